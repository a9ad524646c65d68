Imports System.Runtime.Serialization

''' <summary>
''' Result of a request to the Core service. Success is the only code that is not an error.
''' </summary>
Public Enum ErrorCode
    Success = 0
    Unknown
    NotAuthorized
    InvalidActivationKey
    InvalidStationNumber
    DatabaseError
    ServerFault
    NoResponse
End Enum

''' <summary>
''' Base of every reply from the Core service: the result code and its message.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class CoreMessage
    <DataMember(Order:=0)>
    Public ErrCode As ErrorCode = ErrorCode.Success
    <DataMember(Order:=1)>
    Public ErrMsg As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    Public ReadOnly Property IsError As Boolean
        Get
            Return ErrCode <> ErrorCode.Success
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("{0}: {1}", ErrCode, ErrMsg)
    End Function
End Class

''' <summary>
''' Reply to a request that returns no data.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class CoreResponse
    Inherits CoreMessage

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' Reply to AuthenticateStation. AuthToken goes with every later request of the station.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class CoreAuthResponse
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public AuthToken As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal AuthToken As String)
        Me.AuthToken = AuthToken
    End Sub
End Class
