' Tracks one station at run time by pairing its StationMaster configuration with a live
' StationStatus and recording the latest transaction and the log on and log off times. The log
' methods stamp Date.Now and set StnStatus.IsOnLine, so StnStatus must not be Nothing when they
' run. The read-only properties forward to StnMaster.
Imports System.Runtime.Serialization

<DataContract()>
Public Class StationInfo
    <DataMember()>
    Public StnMaster As StationMaster
    <DataMember()>
    Public StnStatus As StationStatus

    <DataMember()>
    Public LastTxTime As Date
    <DataMember()>
    Public LastTransaction As String
    <DataMember()>
    Public LoggedOn As Date
    <DataMember()>
    Public LoggedOff As Date

    ''' <summary>
    ''' Supplies a fresh StationStatus, with all flags False and zero uptime, so the log methods
    ''' have a status to update.
    ''' </summary>
    Public Sub New(ByVal StnMaster As StationMaster)
        Me.New(StnMaster, New StationStatus)
    End Sub

    Public Sub New(ByVal StnMaster As StationMaster, ByVal StnStatus As StationStatus)
        Me.StnMaster = StnMaster
        Me.StnStatus = StnStatus
    End Sub

    ''' <summary>
    ''' Reads the clock once, so LoggedOn and LastTxTime hold the same value.
    ''' </summary>
    Public Sub StationLoggedOn()
        LoggedOn = Date.Now
        LastTransaction = "Log On"
        LastTxTime = LoggedOn
        StnStatus.IsOnLine = True
    End Sub

    Public Sub StationLoggedOff()
        LoggedOff = Date.Now
        LastTransaction = "Log Off"
        LastTxTime = LoggedOff
        StnStatus.IsOnLine = False
    End Sub

    Public Sub LogTransaction(ByVal TransactionType As String)
        LastTxTime = Date.Now
        LastTransaction = TransactionType
    End Sub

    ''' <summary>
    ''' Uses the station name as the key, so two stations with the same name share an ID.
    ''' </summary>
    Public ReadOnly Property UniqueID() As String
        Get
            Return Name
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return StnMaster.Name
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return StnMaster.Description
        End Get
    End Property

    Public ReadOnly Property IPAddress() As String
        Get
            Return StnMaster.IPAddress
        End Get
    End Property

    ''' <summary>
    ''' Unlike the log methods, this tolerates a missing status and reports False.
    ''' </summary>
    Public ReadOnly Property IsOnLine() As Boolean
        Get
            Return If(StnStatus IsNot Nothing, StnStatus.IsOnLine, False)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("{0} - {1}: Online: {2}; LastTx: {3} - {4}; LoggedOn: {5}; LoggedOff: {6}", Name, IPAddress, IsOnLine.ToString, LastTxTime.ToString, LastTransaction, LoggedOn.ToString, LoggedOff.ToString)
    End Function

End Class
