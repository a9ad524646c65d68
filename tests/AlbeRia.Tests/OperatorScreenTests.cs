// The operator screen through 001's own classes, joined as MainForm joins them, on the Core and reader
// stand-ins (in-process, free ports) and the program's own GPS loopback.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Configuration;
using System.ServiceModel;
using System.ServiceModel.Configuration;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using CoreServer;
using GoogleMapsHelper;
using LocationControllerDriver;
using RenleTro.ZalreRo.RFID;
using RenleTro.Zalrero.Core;
using RenleTro.Zalrero.Core.Shipping;
using RenroVo.Zalrero.TagStructure;
using RenroVo.Zalrero.TagStructure.NApex;
using RfidReader;
using Xunit;
using Rsp = RenleTro.ZalreRo.RFID.LLRPControl.RFIDResponse;

namespace AlbeRia.Tests
{
    /// <summary>The operator screen built as MainForm builds it; message boxes are noted by caption and closed.</summary>
    public sealed class OperatorRig : IDisposable
    {
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
        public const string Hin1 = "ZAL10001A626";
        public readonly CoreService Core = new CoreService(CoreData.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CoreData.xml")));
        public readonly ReaderServer Reader = new ReaderServer(0);
        public readonly IOContainer IO = new IOContainer();
        public readonly OperatorInterfaceForm Form;
        public readonly List<string> Boxes = new List<string>();
        public readonly string Token;
        readonly ServiceHost _host;
        readonly LocationLoopbackServer _gps;
        readonly LLRPControl _reader;
        readonly HttpListener _http = new HttpListener();
        readonly AlbeRia.Forms.HardwareStatus _status = new AlbeRia.Forms.HardwareStatus();
        readonly System.Windows.Forms.Timer _boxCloser = new System.Windows.Forms.Timer { Interval = 50 };

        public OperatorRig()
        {
            string address = CoreService.AddressForPort(FreePort());
            _host = Core.Open(address);
            // The program's endpoint (App.config, read by the Core client) points at this rig's Core.
            var endpoints = ((ClientSection)ConfigurationManager.GetSection("system.serviceModel/client")).Endpoints;
            endpoints.Cast<ChannelEndpointElement>().Single(e => e.Name == "netTcp_CoreMain").Address = new Uri(address);
            Token = Core.AuthenticateStation(Convert.ToBase64String(Encoding.UTF8.GetBytes("T|1"))).AuthToken;
            Reader.Start();
            int httpPort = FreePort();   // the external-address service: answers the caller's address
            _http.Prefixes.Add($"http://127.0.0.1:{httpPort}/");
            _http.Start();
            new Thread(() =>
            {
                try { while (true) { var context = _http.GetContext(); context.Response.OutputStream.Write(Encoding.ASCII.GetBytes("127.0.0.1"), 0, 9); context.Response.Close(); } }
                catch (Exception) { }
            }) { IsBackground = true }.Start();
            OperatorInterfaceForm.selectedShipList = null;

            SettingsTests.UseConfigCopy();
            AppConfig c = AppConfigManager.Configuration;
            c.RFIDReaderIPAddress = "127.0.0.1:" + Reader.Port;
            c.RFIDReaderConnectionAcquiredDebounceCount = 3;
            c.RFIDReaderConnectionLostDebounceMS = 500;
            c.LocationLoopbackIPAddress = "127.0.0.1";
            c.LocationLoopbackPort = FreePort();
            c.LocationLoopbackUpdateFrequencyMS = 1000;
            c.CoreControlEndPoint = "netTcp_CoreMain";
            c.PDFPrefix = "http://127.0.0.1/GetFile.ashx?file=";
            c.ExternalIPAddressServer = "http://127.0.0.1";
            c.LoadStatusReady = "Ready"; c.LoadStatusPickedUp = "In Process"; c.LoadStatusLoaded = "Loaded";

            _gps = new LocationLoopbackServer(c.LocationLoopbackPort) { Latitude = 41.508, Longitude = -85.829, UpdateFrequency = 1000 };
            _gps.Start();
            var gps = new TAIPLocationController("Location Controller", c.LocationBufferSize, c.LocationLoopbackIPAddress, c.LocationLoopbackPort);
            _reader = new LLRPControl(c.RFIDReaderIPAddress, c.RFIDReaderConnectionLostDebounceMS);
            var db = new CoreDatabaseControl();
            var tags = new SmokerTagRFIDController(_reader, gps);
            var net = new InternetConnectivityMonitor(c.ExternalIPAddressServer, httpPort);
            IO.Init(tags, _reader, new StateMachineBoatTracker(tags, gps, db), gps, db, new GoogleDynamicMapAPIController(c.APIMapsKey), net);
            _status.Init(IO);   // MainForm's hardware status panel: starts the internet monitor, shows Core's state
            Form = new OperatorInterfaceForm(IO, null);
            _status._operatorInterfaceForm = Form;
            IntPtr statusHandle = _status.Handle;
            _boxCloser.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().FullName.Contains("MessageBox")).ToList())
                { Boxes.Add(f.Text); f.Close(); }
            };
            _boxCloser.Start();
            Form.Show();
            _reader.Start();
            gps.Start();
            Assert.True(WaitFor(() => _reader.IsIdle && gps.LocationValid), "reader or GPS not up");
            db.StartupCore(_reader.ActivationKey);   // as MainForm on the reader's Idle state
            Form.StartMoveBoat();
            // Signed in at this rig's Core, subscribed (shown on the status board) and its first status sent.
            var coreStatus = (Control)typeof(AlbeRia.Forms.HardwareStatus).GetField("lblCoreStatus", Any).GetValue(_status);
            Assert.True(WaitFor(() => F<Control>("lblOperatorCoreStatus").BackColor == Color.Green && net.IsInternetConnected
                && coreStatus.Text == "Core Status: Connected" && StatusSent(), 20000), "Core or internet not up");
        }

        public GoogleDynamicMapAPIController Map => IO.MapAPIController;
        public DataGridView Boats => F<DataGridView>("gridBoats");
        public T F<T>(string name) => (T)typeof(OperatorInterfaceForm).GetField(name, Any).GetValue(Form);
        public object Call(string name, params object[] args) => typeof(OperatorInterfaceForm).GetMethod(name, Any).Invoke(Form, args);
        public int Col(string column) => F<DataGridViewColumn>(column).Index;
        public DataGridViewRow Row(string assetId) => Boats.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => (string)r.Cells[0].Value == assetId);
        public string Status(string assetId) => Row(assetId)?.Cells[Col("columnBoatsStatus")].Value as string;
        public static void Click(DataGridView grid, int col, int row) =>
            typeof(DataGridView).GetMethod("OnCellClick", Any).Invoke(grid, new object[] { new DataGridViewCellEventArgs(col, row) });
        public ShippingDtl Line(string rowPointer) { lock (Core.Data) return Core.Data.Lines.Single(d => d.RowPointer == rowPointer); }
        bool StatusSent() { lock (Core.Data) return Core.Data.Stations.Any(s => s.LastTransaction == "Status"); }
        public Observation[] Observed(Observation.ObservationType type) { lock (Core.Data) return Core.Data.Observations.Where(o => o.ObsType == type).ToArray(); }

        /// <summary>Refresh on the load list tab, then the load's group number clicked.</summary>
        public void ChooseLoad(string shipGroup, int rows = 3)
        {
            var loads = F<DataGridView>("gridLoadList");
            F<TabControl>("tabControlMain").SelectedTab = F<TabPage>("tabPageLoadList");
            loads.Rows.Clear();
            F<Button>("btnLoadLoadList").PerformClick();
            Assert.True(WaitFor(() => loads.Rows.Count > 0), "no load list");
            Click(loads, 0, loads.Rows.Cast<DataGridViewRow>().Single(x => (string)x.Cells[1].Value == shipGroup).Index);
            Assert.True(rows == 0 || WaitFor(() => Boats.Rows.Count == rows), "load not shown");
        }

        public static string[] TagHex(string hin) =>
            new Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, hin).GetHexStringFull().Split('.');

        public static bool WaitFor(Func<bool> condition, int ms = 10000)
        {
            DateTime end = DateTime.UtcNow.AddMilliseconds(ms);
            while (!condition())
            {
                if (DateTime.UtcNow > end) return false;
                Application.DoEvents();
                Thread.Sleep(20);
            }
            return true;
        }

        static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public void Dispose()
        {
            _boxCloser.Dispose();
            IO.ShutdownAll();
            Form.Close();
            Form.Dispose();
            _status.Dispose();
            _reader.ShutdownWithWait(5000);
            _gps.Stop();
            Reader.Dispose();
            _host.Abort();
            _http.Close();
        }
    }

    public class OperatorScreenTests
    {
        const string Hin1 = OperatorRig.Hin1;

        [Fact]
        public void BoatCycle_TagAcquiredObservedLostAndRestarted()
        {
            using (var r = new OperatorRig())
            {
                r.ChooseLoad("SG2001");
                string[] tag = OperatorRig.TagHex(Hin1);
                r.Reader.Command($"add {tag[0]} {tag[1]} 1");
                Assert.True(OperatorRig.WaitFor(() => r.Status(Hin1) == "In Process" && r.Observed(Observation.ObservationType.ItemRetrieved).Length == 1));
                Assert.Equal("In Process", r.Line("RP-101").AssetShipStatus);
                var me = r.Map.Markers["Me"];   // the carried boat's marker follows the station's fixes
                Assert.True(OperatorRig.WaitFor(() => r.Map.Markers[Hin1].Latitude == me.Latitude && r.Map.Markers[Hin1].Longitude == me.Longitude));

                r.Reader.Command("remove " + tag[1]);
                Assert.True(OperatorRig.WaitFor(() => r.Status(Hin1) == "Ready" && r.Observed(Observation.ObservationType.ItemMoved).Length == 1));
                Assert.Equal(string.Join(".", tag), r.Observed(Observation.ObservationType.ItemMoved)[0].EPCData);
                Assert.True(OperatorRig.WaitFor(() => r.IO.BoatTracker.IsBusy), "cycle not restarted");
            }
        }

        [Fact]
        public void ManualSearch_AddsRowAndMarker_UnknownHinGivesErrorBox()
        {
            using (var r = new OperatorRig())
            {
                var text = r.F<TextBox>("txtNewSearch");
                text.Text = Hin1;
                r.Call("btnNewSearch_Click", null, EventArgs.Empty);
                Assert.True(OperatorRig.WaitFor(() => r.Row(Hin1) != null && r.Map.Markers.ContainsKey(Hin1)));
                text.Text = "NOPE00000000";
                r.Call("btnNewSearch_Click", null, EventArgs.Empty);
                Assert.True(OperatorRig.WaitFor(() => r.Boxes.Contains("Asset Search")));
                Assert.Equal(1, r.Boats.Rows.Count);
            }
        }

        [Fact]
        public void Map_CentreShowAllAndReload()
        {
            using (var r = new OperatorRig())
            {
                r.ChooseLoad("SG2001");
                r.Map.SetMapCenter(0, 0);
                r.Call("btnCenterMap_Click", null, EventArgs.Empty);
                Assert.Equal((41.508f, -85.829f), (r.Map.CenterLatitude, r.Map.CenterLongitude));
                r.Call("btnShowAllMarkers_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "Me", Hin1, "ZAL10002A626" }, r.Map.Markers.Keys.OrderBy(k => k != "Me").ThenBy(k => k));
                r.Map.RemoveAllMarkers();
                r.Call("btnRefreshMap_Click", null, EventArgs.Empty);
                Assert.True(OperatorRig.WaitFor(() => r.Map.Markers.ContainsKey(Hin1) && r.Map.Markers.ContainsKey("Me")));
            }
        }

        [Fact]
        public void RowActions_SelectLoadMarkerAndHide()
        {
            using (var r = new OperatorRig())
            {
                r.ChooseLoad("SG2001");
                OperatorRig.Click(r.Boats, r.Col("columnBoatsSelect"), r.Row(Hin1).Index);
                Assert.True(OperatorRig.WaitFor(() => r.Line("RP-101").AssetShipStatus == "In Process"));
                OperatorRig.Click(r.Boats, r.Col("columnLoadAsset"), r.Row(Hin1).Index);
                Assert.True(OperatorRig.WaitFor(() => r.Line("RP-101").AssetShipStatus == "Loaded" && r.Status(Hin1) == "Loaded"));

                OperatorRig.Click(r.Boats, r.Col("columnBoatsMarkerVisible"), r.Row(Hin1).Index);
                Assert.False(r.Map.Markers.ContainsKey(Hin1));
                OperatorRig.Click(r.Boats, r.Col("columnRemoveMarker"), r.Row("ZAL10002A626").Index);
                Assert.Null(r.Row("ZAL10002A626"));
                // Changing the cell's value, not only a click, takes the marker and the row away too.
                r.Boats[r.Col("columnRemoveMarker"), r.Row(Hin1).Index].Value = "x";
                Assert.Null(r.Row(Hin1));
            }
        }

        [Fact]
        public void LoadList_ChooseLoadShowsAssetsAndDrawing()
        {
            using (var r = new OperatorRig())
            {
                r.ChooseLoad("SG2001");
                Assert.Equal(new[] { "Completed", "Ready" }, r.F<DataGridView>("gridLoadList").Rows.Cast<DataGridViewRow>().Select(x => (string)x.Cells[3].Value).OrderBy(x => x));
                Assert.Equal("Load : SG2001", r.Form.lblSelectedLoad.Text);
                Assert.Equal("http://127.0.0.1/GetFile.ashx?file=SG2001.pdf", r.F<CefSharp.WinForms.ChromiumWebBrowser>("webBrowser2").Address);
                lock (r.Core.Data)
                {
                    r.Core.Data.Loads.Add(new ShippingMstr { GroupNumber = "J-12", ShipGroup = "SG123", LoadShipStatus = "Ready" });
                    r.Core.Data.Loads.Add(new ShippingMstr { GroupNumber = "J-12", ShipGroup = "SG12", LoadShipStatus = "Ready" });
                }
                r.ChooseLoad("SG123, SG12", 0); // one group's name holds the other's
            }
        }

        [Fact]
        public void AfterALoadErrorAScanIsNotReportedAsOffTheLoad()
        {
            using (var r = new OperatorRig())
            {
                lock (r.Core.Data)
                {
                    r.Core.Data.Loads.Add(new ShippingMstr { GroupNumber = "J-9", ShipGroup = "SG9", LoadShipStatus = "Ready" });
                    r.Core.Data.Lines.Add(new ShippingDtl { ShipGroup = "SG9", HIN_VIN = "MISSING00000", RowPointer = "RP-9", AssetShipStatus = "Ready" });
                }
                r.ChooseLoad("SG9", 0);
                Assert.True(OperatorRig.WaitFor(() => r.Boxes.Contains("Asset Retrieval Error")));
                Assert.Equal("Load: None", r.Form.lblSelectedLoad.Text);
                r.Form.AddBoatToGrid(r.IO.DatabaseControl.loadAssetInformation(Hin1).boatInformation);
                OperatorRig.WaitFor(() => false, 300);
                Assert.DoesNotContain("Unknown Asset Picked Up", r.Boxes);
            }
        }

        [Fact]
        public void CorePushedLoadStatusChangesTheRowOnTheUiThread()
        {
            using (var r = new OperatorRig())
            {
                r.ChooseLoad("SG2001");
                int ui = Thread.CurrentThread.ManagedThreadId;
                var threads = new List<int>();
                r.Boats.CellValueChanged += (s, e) => threads.Add(Thread.CurrentThread.ManagedThreadId);
                ShippingDtl line = r.Line("RP-102");
                ThreadPool.QueueUserWorkItem(_ => r.Core.ShippingDtl_Upsert(r.Token, new ShippingDtl
                    { ShipGroup = line.ShipGroup, HIN_VIN = line.HIN_VIN, RowPointer = line.RowPointer, AssetShipStatus = "Loaded" }));
                Assert.True(OperatorRig.WaitFor(() => r.Status("ZAL10002A626") == "Loaded"));
                Assert.All(threads, t => Assert.Equal(ui, t));
            }
        }

        /// <summary>A controller whose response handler is called directly, with the worker's arguments set as SetupTagRead sets them.</summary>
        sealed class HandlerRig
        {
            const BindingFlags NonPublic = BindingFlags.NonPublic | BindingFlags.Instance;
            public readonly SmokerTagRFIDController Ctl = new SmokerTagRFIDController(new LLRPControl("127.0.0.1:1", 1000), new TAIPLocationController("GPS", 10, "127.0.0.1", 1));
            readonly MethodInfo _handler;

            public HandlerRig(string argsType, string handler, params object[] args)
            {
                typeof(SmokerTagRFIDController).GetField("_commandArgs", NonPublic).SetValue(Ctl,
                    Activator.CreateInstance(typeof(SmokerTagRFIDController).GetNestedType(argsType, BindingFlags.NonPublic), NonPublic | BindingFlags.Public, null, args, null));
                _handler = typeof(SmokerTagRFIDController).GetMethod(handler, NonPublic);
            }

            public void Hold(NApexTag tag) => typeof(SmokerTagRFIDController).GetField("_goodTag", NonPublic).SetValue(Ctl, tag);
            public bool Signalled => ((EventWaitHandle)typeof(SmokerTagRFIDController).GetField("_tagWaitEvent", NonPublic).GetValue(Ctl)).WaitOne(0);
            public void Respond(params Rsp[] batch) => _handler.Invoke(Ctl, new object[] { null, batch.ToList() });
        }

        /// <summary>A re-read counts once towards the debounce, and an error spoils only its own response.</summary>
        [Fact]
        public void Acquire_CountsEachReadOnce_ErrorOnlyForItsOwnResponse()
        {
            var rig = new HandlerRig("AcquireTagEventArgs", "_rfidReader_RFIDCommandResponseForAcquireTag", null, (Func<NApexTag, NApexTag, bool>)((a, b) => false), 3);
            var statuses = new List<string>();
            rig.Ctl.AcquireTagStatusEvent += (s, a) => statuses.Add(a.status);
            var tag = new Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, Hin1);
            Action<Rsp.ErrorCode[]> batch = codes => rig.Respond(codes.Select(c => new Rsp(c, c.ToString()) { SmokerTag = tag }).ToArray());

            batch(new[] { Rsp.ErrorCode.TagRead_New });
            batch(new[] { Rsp.ErrorCode.WeakTag, Rsp.ErrorCode.TagRead_ReRead });
            Assert.Single(statuses, s => s.StartsWith("ERR"));
            for (int i = 1; i <= 3; i++)
            {
                if (i == 3)   // a foreign tag ahead in the batch spoils only its own response
                    rig.Respond(new Rsp(Rsp.ErrorCode.TagRead_New, "foreign"), new Rsp(Rsp.ErrorCode.TagRead_ReRead, "") { SmokerTag = tag });
                else
                    batch(new[] { Rsp.ErrorCode.TagRead_ReRead });
                Assert.Equal(i == 3, rig.Signalled);
            }
        }

        /// <summary>The lost-tag wait ends on the held tag's own loss, not on another tag's loss in its batch.</summary>
        [Fact]
        public void Lose_EndsOnTheHeldTagsLossOnly()
        {
            var held = new Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, Hin1);
            var other = new Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, "ZAL10002A626");
            var rig = new HandlerRig("LoseTagEventArgs", "_rfidReader_RFIDCommandResponseForLoseTag", null, held, (Func<NApexTag, NApexTag, bool>)((a, b) => false), 500);
            rig.Hold(held);

            rig.Respond(new Rsp(Rsp.ErrorCode.TagRead_ReRead, "") { SmokerTag = held }, new Rsp(Rsp.ErrorCode.TagReadLost, "") { SmokerTag = other });
            Assert.False(rig.Signalled);
            rig.Respond(new Rsp(Rsp.ErrorCode.TagReadLost, "") { SmokerTag = held });
            Assert.True(rig.Signalled);
        }
    }
}
