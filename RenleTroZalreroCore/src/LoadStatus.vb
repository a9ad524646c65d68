Imports System.Runtime.Serialization

''' <summary>
''' New ship status of one load line, pushed by the Core service to the subscribed stations.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{AssetId} {LoadStatus} {RowPointer}")>
Public Class LoadStatus
    <DataMember(Order:=0)>
    Public AssetId As String
    <DataMember(Order:=1)>
    Public LoadStatus As String
    <DataMember(Order:=2)>
    Public RowPointer As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal AssetId As String, ByVal NewStatus As String, ByVal RowPointer As String)
        Me.AssetId = AssetId
        Me.LoadStatus = NewStatus
        Me.RowPointer = RowPointer
    End Sub
End Class

Public Delegate Sub LoadStatusChangedDelegate(NewLoadStatus As LoadStatus)
Public Delegate Sub RFIDTagReadDelegate(TagInfo As RFIDTagReadInfo)
