Imports System.Runtime.Serialization

''' <summary>
''' Label request for one asset: PrintLabel asks for its first label, ReprintLabel for another.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{AssetId} {PrintLabel} {ReprintLabel}")>
Public Class LabelPrint
    Inherits CoreMessage

    <DataMember(Order:=0, IsRequired:=True)>
    Public AssetId As String
    <DataMember(Order:=1)>
    Public PrintLabel As Boolean
    <DataMember(Order:=2)>
    Public ReprintLabel As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal AssetId As String, ByVal PrintLabel As Boolean, ByVal ReprintLabel As Boolean)
        Me.AssetId = AssetId
        Me.PrintLabel = PrintLabel
        Me.ReprintLabel = ReprintLabel
    End Sub
End Class

''' <summary>
''' Reply carrying a list of label requests.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class LabelPrintListResp
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public LabelPrintList As List(Of LabelPrint)

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal LabelPrintList As List(Of LabelPrint))
        Me.LabelPrintList = LabelPrintList
    End Sub
End Class
