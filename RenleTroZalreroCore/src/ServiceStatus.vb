Imports System.Runtime.Serialization

''' <summary>
''' Serializable Service Status information class
''' </summary>
<Serializable(), DataContract> Public Class ServiceStatus
    ''' <summary>
    ''' Without Order, these members are serialized in alphabetical order, so renaming one
    ''' changes its position.
    ''' </summary>
    <DataMember()> Public ServiceName As String
    <DataMember()> Public IsOpen As Boolean
    <DataMember()> Public state As ServiceState
    <DataMember()> Public ErrMsg As String

    ''' <summary>
    ''' Service State
    ''' </summary>
    Public Enum ServiceState
        UnKnown
        Open
        Closed
    End Enum

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ServiceName As String, IsOpen As Boolean, ErrMsg As String)
        Me.ServiceName = ServiceName
        Me.IsOpen = IsOpen
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Set the state
    ''' </summary>
    Public Sub SetState(IsOpen As Boolean, ErrMsg As String)
        ' Neither this nor the constructor sets state, so it stays UnKnown (0) until assigned
        ' directly. IsOpen is tracked separately.
        Me.IsOpen = IsOpen
        Me.ErrMsg = ErrMsg
    End Sub

End Class
