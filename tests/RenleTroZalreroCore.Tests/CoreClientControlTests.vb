Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports System.Threading
Imports CoreServer
Imports RenleTro.Zalrero.Core
Imports RenleTro.Zalrero.Core.Shipping
Imports RenroVo.Zalrero.TagStructure
Imports Xunit

''' <summary>
''' CoreClientControl against the Core stand-in, hosted in this process on a free loopback port.
''' </summary>
Public Class CoreClientControlTests
    Private Const EndPoint As String = "netTcp_CoreMain"
    Private Shared ReadOnly DataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CoreData.xml")

    Private Shared Function FreeUri() As String
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return CoreService.AddressForPort(port)
    End Function

    Private Shared Function WaitFor(Condition As Func(Of Boolean), Optional Timeout_ms As Integer = 20000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do Until Condition()
            If sw.ElapsedMilliseconds > Timeout_ms Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    Private Shared Function NewObservation(Epc As String) As Observation
        Return New Observation With {.ObservationTime = Date.Now, .EPCData = Epc, .StationName = "Forklift 7",
            .Latitude = 44.98, .Longitude = -93.27, .ObsType = Observation.ObservationType.ItemRetrieved}
    End Function

    Private Shared Function Observed(Svc As CoreService, Epc As String) As Boolean
        SyncLock Svc.Data
            Return Svc.Data.Observations.Any(Function(o) o.EPCData = Epc)
        End SyncLock
    End Function

    <Fact>
    Public Sub SignsInLooksUpUpsertsAndLogs()
        Dim uri As String = FreeUri()
        Dim svc As New CoreService(CoreData.Load(DataFile))
        Dim host As ServiceHost = svc.Open(uri)
        Dim ctl As New CoreClientControl(EndPoint, uri, "SN-7|7")
        Dim pushed As LoadStatus = Nothing
        Dim pushedEvent As New ManualResetEvent(False)
        Dim handler As LoadStatusChangedDelegate = Sub(s)
                                                       pushed = s
                                                       pushedEvent.Set()
                                                   End Sub
        AddHandler CoreCallbackHandler.LoadStatusChangedEvent, handler
        Try
            ctl.Start()
            Assert.True(WaitFor(Function() ctl.IsConnected))

            Dim asset As Asset = Nothing
            Assert.True(ctl.AssetMaster_GetByAssetId("ZAL10001A626", asset))
            Assert.Equal("PT22", asset.Model)
            Assert.False(ctl.AssetMaster_GetByAssetId("NOPE", asset))
            Assert.Equal(ErrorCode.DatabaseError, asset.ErrCode)

            Dim loads As ShippingMstrResp = Nothing
            Assert.True(ctl.ShippingMstr_GetByLoadShipStatus("Ready", loads))
            Assert.Equal("SG2001", loads.ShippingMstrList.Single().ShipGroup)

            Dim lines As ShippingDtlResp = Nothing
            Assert.True(ctl.ShippingDtl_GetByShipGroup_HIN_VIN("SG2001", "ZAL10001A626", lines))
            Dim line As ShippingDtl = lines.ShippingDtlList.Single()
            line.AssetShipStatus = "In Process"
            Dim reply As CoreResponse = Nothing
            Assert.True(ctl.ShippingDtl_Upsert(line, reply))
            Assert.True(pushedEvent.WaitOne(10000))
            Assert.Equal("ZAL10001A626", pushed.AssetId)
            Assert.Equal("In Process", pushed.LoadStatus)
            SyncLock svc.Data
                Assert.Equal("In Process", svc.Data.Lines.Single(Function(d) d.RowPointer = "RP-101").AssetShipStatus)
            End SyncLock

            Assert.True(ctl.LogObservation(NewObservation("3000.E280.1160.6000.0207.1A2B.3C4D")))
            Assert.True(WaitFor(Function() Observed(svc, "3000.E280.1160.6000.0207.1A2B.3C4D")))
        Finally
            RemoveHandler CoreCallbackHandler.LoadStatusChangedEvent, handler
            ctl.ShutdownWithWait(10000)
            host.Abort()
        End Try
    End Sub

    <Fact>
    Public Sub FailedRequestClosesAndReconnects()
        Dim uri As String = FreeUri()
        Dim svc As New CoreService(CoreData.Load(DataFile))
        Dim host As ServiceHost = svc.Open(uri)
        Dim ctl As New CoreClientControl(EndPoint, uri, "SN-9|9")
        Try
            ctl.Start()
            ' Once the status is sent after sign-in, the worker idles and only a request fails.
            Assert.True(WaitFor(Function()
                                    SyncLock svc.Data
                                        Return svc.Data.Stations.Any(Function(s) s.LastTransaction = "Status")
                                    End SyncLock
                                End Function))
            ' A tag type outside the enum can't be serialized, so the request throws and closes.
            Dim reply As CoreResponse = Nothing
            Assert.False(ctl.AssetMaster_Upsert(New Asset With {.AssetId = "X", .TagType = CType(0, Zalrero128.TagType)}, reply))
            Assert.Equal(ErrorCode.ServerFault, reply.ErrCode)
            Assert.True(WaitFor(Function() ctl.IsConnected, 30000))
            Dim asset As Asset = Nothing
            Assert.True(ctl.AssetMaster_GetByAssetId("ZAL10002A626", asset))
        Finally
            ctl.ShutdownWithWait(10000)
            host.Abort()
        End Try
    End Sub

    <Fact>
    Public Sub EmptySerialIsRefused()
        Dim uri As String = FreeUri()
        Dim host As ServiceHost = New CoreService(CoreData.Load(DataFile)).Open(uri)
        Dim ctl As New CoreClientControl(EndPoint, uri, "")
        Try
            ctl.Start()
            Assert.True(WaitFor(Function() ctl.LastErrorCode = ErrorCode.InvalidActivationKey))
            Assert.False(ctl.IsConnected)
        Finally
            ctl.ShutdownWithWait(10000)
            host.Abort()
        End Try
    End Sub

    <Fact>
    Public Sub ObservationsWaitOfflineAndGoWhenTheServerIsBack()
        Dim uri As String = FreeUri()
        Dim store As String = Path.Combine(CoreClientControl.GetCommonAppDataPath(), "Data")
        If Directory.Exists(store) Then Directory.Delete(store, True)
        Dim ctl As New CoreClientControl(EndPoint, uri, "SN-8|8")
        Dim host As ServiceHost = Nothing
        Try
            ctl.Start()
            Assert.True(ctl.LogObservation(NewObservation("3000.E280.1160.6000.0207.1A2B.3C4E")))
            Assert.True(WaitFor(Function() Directory.GetFiles(store).Length = 1))

            Dim svc As New CoreService(CoreData.Load(DataFile))
            host = svc.Open(uri)
            Assert.True(WaitFor(Function() Observed(svc, "3000.E280.1160.6000.0207.1A2B.3C4E"), 40000))
            Assert.True(WaitFor(Function() Directory.GetFiles(store).Length = 0))
        Finally
            ctl.ShutdownWithWait(10000)
            If host IsNot Nothing Then host.Abort()
        End Try
    End Sub
End Class
