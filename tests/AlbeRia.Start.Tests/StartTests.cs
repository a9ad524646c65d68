using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Configuration;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using AlbeRia.Forms;
using CoreServer;
using GoogleMapsHelper;
using LocationControllerDriver;
using MetroFramework.Controls;
using RenleTro.Zalrero.Core;
using RenleTro.ZalreRo.RFID;
using RfidReader;
using Xunit;

namespace AlbeRia.Tests
{
    /// <summary>
    /// The station program: MainForm and the IOContainer it fills, with the reader and Core stand-ins
    /// hosted in this process on free loopback ports and the config that AppConfig reads written for them.
    /// </summary>
    public class StartTests : IDisposable
    {
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
        private const string Station = "Test Station 7", Admin = "AdminT1", Engineer = "EngineerT1";
        private readonly ReaderServer _reader = new ReaderServer(0) { Serial = "SR-T1", Id = "0016251049BC" };
        private readonly CoreService _core = new CoreService(CoreData.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CoreData.xml")));
        private readonly ServiceHost _host;
        private readonly int _gpsPort = FreePort();
        private readonly string _configFile;
        private readonly byte[] _configBefore;

        public StartTests()
        {
            _reader.Start();
            string coreUri = CoreService.AddressForPort(FreePort());
            // The program's endpoint (App.config, read by the Core client) points at this test's Core.
            var client = (ClientSection)ConfigurationManager.GetSection("system.serviceModel/client");
            client.Endpoints.Cast<ChannelEndpointElement>().Single(e => e.Name == "netTcp_CoreMain").Address = new Uri(coreUri);
            _host = _core.Open(coreUri);

            var config = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/AlbeRia.config"));
            void Set(string key, object value) => config.Descendants("add").Single(a => (string)a.Attribute("key") == key).SetAttributeValue("value", value);
            Set("RFIDReaderIPAddress", "127.0.0.1:" + _reader.Port);
            Set("LocationLoopbackPort", _gpsPort);
            Set("RFIDStationName", Station);
            Set("AdminPassword", Admin);
            Set("EngineerPassword", Engineer);
            Set("RequireCredentials", true);
            Set("ApplicationFullScreen", false);
            // An AppConfig made with its constructor would write the defaults where no config is installed.
            var unwritten = FormatterServices.GetUninitializedObject(typeof(AppConfig));
            string folder = Directory.CreateDirectory((string)typeof(AppConfig).GetMethod("GetCommonAppDataPath", Private).Invoke(unwritten, null)).FullName;
            _configFile = Path.Combine(folder, "AlbeRia.config");
            _configBefore = File.Exists(_configFile) ? File.ReadAllBytes(_configFile) : null;
            config.Save(_configFile);
            AppConfigManager.Initialize();
            ProgramControlGlobal.GlobalState = new ApplicationState();
            ProgramControlGlobal.ShutdownFlag = false;
        }

        public void Dispose()
        {
            _host.Abort();
            _reader.Dispose();
            // The installed config goes back as it was, or goes where there was none.
            if (_configBefore != null) File.WriteAllBytes(_configFile, _configBefore); else File.Delete(_configFile);
        }

        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        private static T Field<T>(object owner, string name) => (T)owner.GetType().GetField(name, Private).GetValue(owner);

        private static void WaitUntil(Func<bool> done, int ms = 20000)
        {
            var watch = Stopwatch.StartNew();
            while (!done() && watch.ElapsedMilliseconds < ms)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            Assert.True(done());
        }

        /// <summary>Runs act while a timer answers each modal form it opens; after 10 s any left is closed.</summary>
        private static void WithDialogs(Action act, Action<Form> answer)
        {
            var watch = Stopwatch.StartNew();
            var timer = new System.Windows.Forms.Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
                    if (watch.ElapsedMilliseconds > 10000) form.Close(); else answer(form);
            };
            timer.Start();
            try { act(); } finally { timer.Dispose(); }
        }

        /// <summary>A MainForm shown without its Load, which would start the station's devices.</summary>
        private static MainForm ShownWithoutDevices()
        {
            var form = new MainForm();
            form.Load -= (EventHandler)typeof(MainForm).GetMethod("MainForm_Load", Private).CreateDelegate(typeof(EventHandler), form);
            form.Show();
            Application.DoEvents();
            return form;
        }

        private bool StationOnLine() { lock (_core.Data) return _core.Data.Stations.SingleOrDefault()?.StnStatus.IsOnLine == true; }

        [Fact]
        public void StartShowsStatusBoardAndReaderConnectionStartsCoreAndOperatorScreen()
        {
            using (var form = new MainForm())
            {
                bool operatorScreenOpened = false;
                // The operator screen opens by itself and holds MainForm's loop until it is hidden (as Back does).
                var back = new System.Windows.Forms.Timer { Interval = 50 };
                back.Tick += (s, e) =>
                {
                    if (form._operatorInterfaceForm?.Visible != true) return;
                    operatorScreenOpened = true;
                    form._operatorInterfaceForm.Hide();
                };
                back.Start();
                form.Show();
                var board = Field<HardwareStatus>(form, "hardwareStatus");
                string Label(string name) => Field<MetroLabel>(board, name).Text;
                try
                {
                    WaitUntil(() => operatorScreenOpened && Label("lblCoreStatus") == "Core Status: Connected" && Label("lblGPSStatus").StartsWith("GPS: Locked")
                        && StationOnLine());
                }
                finally { back.Dispose(); form.Close(); form._operatorInterfaceForm?.Dispose(); }

                Assert.Equal("RFID Status: Connected", Label("lblReaderStatus"));
                Assert.Same(ProgramControlGlobal.IOSystem, Field<IOContainer>(form, "_ioContainer"));
            }
        }

        [Fact]
        public void LogInTakesEngineerOrAdminPasswordAndShowsSettingsRefusesOthers()
        {
            using (var form = ShownWithoutDevices())
            {
                var logIn = Field<MetroButton>(form, "btnLogIn");
                var settings = Field<MetroButton>(form, "btnSettings");
                var boxes = new System.Collections.Generic.List<string>();
                void LogIn(string password) => WithDialogs(logIn.PerformClick, dialog =>
                {
                    if (dialog is ZalraRex.MetroPasswordDialog passwordDialog)
                    {
                        Field<TextBox>(passwordDialog, "lblPassword").Text = password;
                        Field<Button>(passwordDialog, "btnOk").PerformClick();
                    }
                    else { boxes.Add(dialog.Text); dialog.Close(); }
                });

                LogIn("wrong1");
                Assert.Equal(new[] { "Invalid Password" }, boxes);
                Assert.False(settings.Visible);

                LogIn(Engineer);
                Assert.True(settings.Visible);
                Assert.Equal("Log Out", logIn.Text);
                logIn.PerformClick();
                Assert.False(settings.Visible);
                Assert.Equal(ApplicationState.PriviledgeLevel.Operator, ProgramControlGlobal.GlobalState.UserLevel);

                LogIn(Admin);
                Assert.True(settings.Visible);
                Assert.Equal(ApplicationState.PriviledgeLevel.Admin, ProgramControlGlobal.GlobalState.UserLevel);
                Assert.Single(boxes);
            }
        }

        [Fact]
        public void AboutShowsStationName()
        {
            using (var form = ShownWithoutDevices())
            {
                string shown = null;
                WithDialogs(Field<MetroButton>(form, "btnAbout").PerformClick, dialog =>
                {
                    shown = (dialog as AboutBox)?.Description;
                    dialog.Close();
                });
                Assert.Equal("RFID Station Name: " + Station, shown);
            }
        }

        [Fact]
        public void ShutdownAllStopsReadingGpsMonitorAndLogsOffCore()
        {
            var server = new LocationLoopbackServer(_gpsPort) { Latitude = 41.5, Longitude = -85.8, UpdateFrequency = 100 };
            server.Start();
            var reader = new LLRPControl("127.0.0.1:" + _reader.Port, 1000);
            var gps = new TAIPLocationController("Location Controller", 10, "127.0.0.1", _gpsPort);
            var core = new CoreDatabaseControl();
            var tags = new SmokerTagRFIDController(reader, gps);
            var monitor = new InternetConnectivityMonitor("http://127.0.0.1", FreePort());
            var io = new IOContainer();
            io.Init(tags, reader, new StateMachineBoatTracker(tags, gps, core), gps, core, new GoogleDynamicMapAPIController("key"), monitor);
            try
            {
                reader.Start();
                gps.Start();
                monitor.Start();
                WaitUntil(() => reader.IsIdle && gps.LocationValid);
                core.StartupCore(reader.ActivationKey);
                reader.EnableRead();
                WaitUntil(() => !reader.IsIdle && StationOnLine());

                io.ShutdownAll();

                WaitUntil(() => { lock (_core.Data) return reader.IsIdle && _core.Data.Stations.Single().LastTransaction == "Log Off"; });
                Assert.False(gps.IsStarted);
                Assert.False(monitor.IsStarted);
            }
            finally
            {
                reader.ShutdownWithWait(10000);
                server.Stop();
            }
        }
    }
}
