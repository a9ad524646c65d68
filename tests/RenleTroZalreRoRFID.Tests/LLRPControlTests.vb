Imports System.Threading
Imports RenleTro.ZalreRo.RFID
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility
Imports RenroVo.Zalrero.TagStructure
Imports RfidReader
Imports Xunit
Imports ErrorCode = RenleTro.ZalreRo.RFID.LLRPControl.RFIDResponse.ErrorCode

''' <summary>An LLRPControl on the stand-in reader (in-process, free port), with what it raises.</summary>
Public Class ReaderRig
    Implements IDisposable

    Public Const LostTime_ms As Integer = 1000
    Public ReadOnly Reader As New ReaderServer(0) With {.Serial = "SR-T1", .Id = "0016251049BC"}
    Public ReadOnly Control As LLRPControl
    Public ReadOnly Responses As New List(Of LLRPControl.RFIDResponse)
    Public ReadOnly Connected As New List(Of Boolean)

    Public Sub New()
        Reader.Start()
        Control = New LLRPControl("127.0.0.1:" & Reader.Port, LostTime_ms)
        AddHandler Control.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
        AddHandler Control.RFIDCommandResponse, AddressOf OnResponse
        Control.Start()
        Assert.True(WaitFor(Function() Control.IsIdle), "reader not reached")
    End Sub

    Private Sub OnConnectionStatusChanged(ByVal IsConnected As Boolean)
        SyncLock Connected
            Connected.Add(IsConnected)
        End SyncLock
    End Sub

    Private Sub OnResponse(ByVal sender As Object, ByVal RspList As List(Of LLRPControl.RFIDResponse))
        SyncLock Responses
            Responses.AddRange(RspList)
        End SyncLock
    End Sub

    ''' <summary>Puts the tag into the reader's field on antenna 1, as a user's typed line does.</summary>
    Public Sub PutInField(ByVal Tag As EPCMemory, Optional ByVal Into As ReaderServer = Nothing)
        Call If(Into, Reader).Command("add " & Tag.ProtocolControl.ToString("X4") & " " & ArrayEx.AsString(Tag.GetEPCData(), "X4") & " 1")
    End Sub

    Public Sub TakeOut(ByVal Tag As EPCMemory)
        Reader.Command("remove " & ArrayEx.AsString(Tag.GetEPCData(), "X4"))
    End Sub

    ''' <summary>Antenna 1 enabled and reading started.</summary>
    Public Sub EnableRead()
        Control.SetAntennaConfiguration(1, True, 25.0, 0)
        Control.EnableRead()
    End Sub

    Public Function Seen(ByVal Match As Func(Of LLRPControl.RFIDResponse, Boolean)) As List(Of LLRPControl.RFIDResponse)
        SyncLock Responses
            Return Responses.Where(Match).ToList()
        End SyncLock
    End Function

    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Timeout_ms As Integer = 8000) As Boolean
        Dim Deadline As DateTime = DateTime.UtcNow.AddMilliseconds(Timeout_ms)
        Do Until Condition()
            If DateTime.UtcNow > Deadline Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Control.ShutdownWithWait(10000)
        Reader.Dispose()
    End Sub
End Class

Public Class LLRPControlTests
    <Fact>
    Public Sub Start_ConnectsReachesIdleAndGivesActivationKey()
        Using Rig As New ReaderRig()
            SyncLock Rig.Connected
                Assert.Equal({True}, Rig.Connected)
            End SyncLock
            Assert.Equal("SR-T1|00-16-25-10-49-BC", Rig.Control.ActivationKey)
            Assert.Equal(4, Rig.Control.NumAntennas)
        End Using
    End Sub

    <Fact>
    Public Sub SetAntennaConfiguration_ChangesPowerAskedOfReader()
        Using Rig As New ReaderRig()
            Rig.Control.SetAntennaConfiguration(New LLRPControl.AntennaConfig(2, 25.1, 0, True))
            Rig.Control.EnableRead()
            Assert.True(ReaderRig.WaitFor(Function() Rig.Reader.AskedPower(2) = 25.0))

            Rig.Control.SetAntennaConfiguration(2, True, 30.0, 0)
            Rig.Control.ChangeAntennaConfig()
            Assert.True(ReaderRig.WaitFor(Function() Rig.Reader.AskedPower(2) = 30.0))
        End Using
    End Sub

    <Fact>
    Public Sub EnableRead_ReportsTagNewOnceThenReReadThenLostOnceTakenOut()
        Using Rig As New ReaderRig()
            Rig.EnableRead()
            Dim Tag As New Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, "ABC12345D678")
            Rig.PutInField(Tag)

            Assert.True(ReaderRig.WaitFor(Function() Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagRead_ReRead).Count >= 3))
            Dim NewReads = Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagRead_New)
            Assert.Equal("ABC12345D678", Assert.Single(NewReads).SmokerTag.HIN)
            Assert.Empty(Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagReadLost))

            Rig.TakeOut(Tag)
            Assert.True(ReaderRig.WaitFor(Function() Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagReadLost).Count > 0))
            Assert.Equal("ABC12345D678", Assert.Single(Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagReadLost)).SmokerTag.HIN)
        End Using
    End Sub

    <Fact>
    Public Sub EnableRead_ReportsTrailerTagVinAndUnknownTagAsInvalidType()
        Using Rig As New ReaderRig()
            Rig.EnableRead()
            Rig.PutInField(New ZalreroTrl128(ZalreroTrl128.FilterValues.SingleItem, ZalreroTrl128.TagType.Trailer, "5ABCDEFGHJK000123"))
            Rig.Reader.Command("add 3000 3034257BF7194E4000001A85 1")

            Assert.True(ReaderRig.WaitFor(Function() Rig.Seen(Function(r) r.ErrCode = ErrorCode.InvalidTagTypeRead).Count > 0 AndAlso
                                                  Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagRead_New).Count > 0))
            Dim Trailer = Assert.Single(Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagRead_New))
            Assert.Equal("5ABCDEFGHJK000123", Trailer.SmokerTrlTag.VIN)
            Assert.Null(Trailer.SmokerTag)
        End Using
    End Sub

    <Fact>
    Public Sub ReaderDroppedWhileReading_ResumesReadingWhenBackOnSamePort()
        Using Rig As New ReaderRig()
            Rig.EnableRead()
            Assert.True(ReaderRig.WaitFor(Function() Not Rig.Control.IsIdle))
            Dim Port As Integer = Rig.Reader.Port
            Rig.Reader.Dispose()
            Assert.True(ReaderRig.WaitFor(Function() Rig.Connected.Contains(False)))
            Using Again As New ReaderServer(Port)
                Again.Start()
                Rig.PutInField(New Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, "ZAL10001A626"), Again)
                Assert.True(ReaderRig.WaitFor(Function() Rig.Seen(Function(r) r.ErrCode = ErrorCode.TagRead_New AndAlso r.SmokerTag.HIN = "ZAL10001A626").Count = 1))
            End Using
        End Using
    End Sub
End Class
