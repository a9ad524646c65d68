' Returns either a list of StationMaster records or an error carried by the CoreMessage base.
Imports System.Runtime.Serialization

<Serializable(),
DataContract(),
CLSCompliant(False),
DebuggerDisplay("{ToString(),nq}")>
Public Class StationMasterListResponse
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public StnMasterList As List(Of StationMaster) = Nothing

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Copies the caller's elements into a list the response owns, so later adds or removes on the
    ''' caller's list don't reach it. The StationMaster objects themselves are still shared.
    ''' </summary>
    Public Sub New(ByVal StnMstrLst As List(Of StationMaster))
        StnMasterList = New List(Of StationMaster)()
        If StnMasterList IsNot Nothing Then
            StnMasterList.AddRange(StnMstrLst)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return MyBase.ToString()
    End Function

End Class
