using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using AlbeRia;
using LocationControllerDriver;
using MetroFramework;
using Westwind.Utilities.Configuration;
using Xunit;
using ZalraRex;

// The settings and debug screens, theme and application state, on a temporary copy of the
// stand-ins' config (the installed config is never read or written).
public class SettingsTests
{
    static readonly string ConfigFile = Path.Combine(Path.GetTempPath(), $"alberia-settings-{Process.GetCurrentProcess().Id}.config");

    public SettingsTests() => UseConfigCopy();

    /// <summary>AppConfigManager reads a fresh copy of the stand-ins' config, never the installed one.</summary>
    internal static void UseConfigCopy()
    {
        File.Copy(Path.Combine(Root(), "stubs", "AlbeRia.config"), ConfigFile, true);
        var config = (AppConfig)FormatterServices.GetUninitializedObject(typeof(AppConfig));
        config.Initialize(new ConfigurationFileConfigurationProvider<AppConfig> { ConfigurationFile = ConfigFile, ConfigurationSection = "AppConfig" });
        typeof(AppConfigManager).GetProperty("Configuration").SetValue(null, config);
    }

    static string Root([System.Runtime.CompilerServices.CallerFilePath] string file = "") => Path.GetFullPath(Path.Combine(Path.GetDirectoryName(file), "..", ".."));
    static T F<T>(object o, string name) => (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
    static void Call(object o, string name, params object[] args) => o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);
    static string Saved(string key) => File.ReadLines(ConfigFile).First(l => l.Contains($"key=\"{key}\""));

    static SettingsDebugForm Form(IOContainer io = null)
    {
        var form = new SettingsDebugForm();
        IntPtr handle = F<TabControl>(form, "tabControl").Handle;
        form.Init(io ?? new IOContainer());
        return form;
    }

    [Fact] // the settings page loads every editor, and leaving the page by another tab saves it and says so
    public void SettingsPageIsLoadedAndSavedOnTabChange()
    {
        AppConfigManager.Configuration.RFIDReaderAntennaNumber = 2;
        using (var form = Form())
        {
            var page = F<SimplifiedSettings>(form, "simplifiedSettings");
            var number = F<BigButtonNumericEdit>(page, "bigButtonNumericEditRFIDAntennaNumber");
            Assert.Equal(2, number.GetIntValue());
            number.SetValue(1);
            F<BigButtonNumericEdit>(page, "bigButtonNumericEditRFIDAntenna1Power").SetValue(28.5);
            int saved = 0;
            form.SettingsSavedEvent += e => saved++;
            var tabs = F<TabControl>(form, "tabControl");
            tabs.SelectedTab = F<TabPage>(form, "tabPageAllSettings");

            Assert.Equal(1, saved);
            Assert.Contains("value=\"1\"", Saved("RFIDReaderAntennaNumber"));
            Assert.Contains("value=\"28.5\"", Saved("RFIDReaderAntennaPowerDbm"));
            // the all-settings page is filled again when shown, with the values just saved
            var grid = F<DataGridView>(F<SettingsManager>(form, "settingsManager"), "_grid");
            Assert.Equal("28.5", grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == "RFIDReaderAntennaPowerDbm").Cells[1].Value);
        }
    }

    [Fact] // every editable config value is listed; an edit is saved to the file and read back
    public void AllSettingsEditIsSavedAndReadBack()
    {
        var manager = new SettingsManager();
        manager.Init();
        var grid = F<DataGridView>(manager, "_grid");
        Assert.Equal(typeof(AppConfig).GetProperties().Count(p => p.DeclaringType == typeof(AppConfig) && p.CanWrite), grid.Rows.Count);
        grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == "RFIDStationName").Cells[1].Value = "Yard Seven";
        Call(manager, "btnSave_Click", null, EventArgs.Empty);
        AppConfigManager.Configuration.RFIDStationName = "changed";
        SettingsManager.LoadSettings();
        Assert.Equal("Yard Seven", AppConfigManager.Configuration.RFIDStationName);
    }

    [Fact] // with the loopback (TCP) GPS the location page is set up and its terminal shows the TAIP frames
    public void LocationPageShowsTaipFramesOfTheLoopbackSource()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        CultureInfo culture = CultureInfo.CurrentCulture;
        CultureInfo.CurrentCulture = new CultureInfo("de-DE");   // a comma decimal separator
        try { Assert.Contains("+415000000-0858000000+", new LocationLoopbackServer { Latitude = 41.5, Longitude = -85.8 }.Message); }
        finally { CultureInfo.CurrentCulture = culture; }
        var server = new LocationLoopbackServer(port) { Latitude = 41.5, Longitude = -85.8, UpdateFrequency = 100 };
        server.Start();
        var gps = new TAIPLocationController("Location Controller", 10, "127.0.0.1", port);
        try
        {
            var io = new IOContainer();
            io.Init(null, null, null, gps, null, null, null);
            using (var form = Form(io))
            {
                var debug = F<SerialDeviceDebug>(form, "locationServerSerialDebug");
                F<CheckBox>(debug, "chkbxShowTerminalTraffic").Checked = true;
                gps.Start();
                var terminal = F<TextBoxBase>(debug, "txtDeviceTerminal");
                var watch = Stopwatch.StartNew();
                while (!terminal.Text.Contains(">") && watch.ElapsedMilliseconds < 5000)
                    Application.DoEvents();
                Assert.Contains(">>RLN", terminal.Text);
            }
        }
        finally
        {
            gps.Stop();
            server.Stop();
        }
    }

    [Fact] // the debug page traces the items checked in debuglist.xml, each entry once, and not the others
    public void DebugPageShowsCheckedItemsOnly()
    {
        using (var form = Form())
        {
            var logger = F<DebugLoggerControl>(F<SystemDebug>(form, "systemDebug"), "debugLoggerControlSystem");
            F<CheckBox>(logger, "cbLogToFile").Checked = false;
            new TraceEntry("tracked step", TraceLevel.Info, "State Machine Boat Tracker");
            new TraceEntry("unchecked step", TraceLevel.Info, "Location Controller");
            string log = F<TextBoxBase>(logger, "txtStatusLog").Text;
            Assert.Single(log.Split('\n'), l => l.Contains("tracked step"));
            Assert.DoesNotContain("unchecked step", log);
        }
    }

    [Fact] // a "System" entry shows once: SystemDebug's own listener is "System", so debuglist.xml doesn't list it
    public void DebugPageShowsSystemEntriesOnce()
    {
        using (var form = Form())
        {
            var logger = F<DebugLoggerControl>(F<SystemDebug>(form, "systemDebug"), "debugLoggerControlSystem");
            F<CheckBox>(logger, "cbLogToFile").Checked = false;
            new TraceEntry("system step", TraceLevel.Info, "System");
            Assert.Single(F<TextBoxBase>(logger, "txtStatusLog").Text.Split('\n'), l => l.Contains("system step"));
        }
    }

    [Fact] // the settings page's keyboard types into the editor that had the focus last
    public void KeyboardTargetsTheFocusedSettingsEditor()
    {
        using (var form = Form())
        {
            var page = F<SimplifiedSettings>(form, "simplifiedSettings");
            var power = F<BigButtonNumericEdit>(page, "bigButtonNumericEditRFIDAntenna1Power").NumericUpDownControl;
            typeof(Control).GetMethod("OnEnter", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(power, new object[] { EventArgs.Empty });
            Assert.Same(power, F<OnScreenKeyboardButton>(page, "onScreenKeyboardButton").FocusControl);
        }
    }

    [Fact] // dark mode off on the settings page -> saved as Light and applied to the forms shown next
    public void DarkModeOffGivesTheLightTheme()
    {
        AppConfigManager.Configuration.ApplicationTheme = "Dark";
        using (var form = Form())
        {
            F<BigButtonCheckBox>(F<SimplifiedSettings>(form, "simplifiedSettings"), "bigButtonCheckBoxDarkMode").Checked = false;
            Call(form, "btnBack_Click", null, EventArgs.Empty);
            Assert.Contains("value=\"Light\"", Saved("ApplicationTheme"));
            using (var other = new SettingsDebugForm())
            {
                ProgramControlGlobal.SetStyleAndThemeFromAppData(other);
                Assert.Equal(MetroThemeStyle.Light, F<MetroFramework.Controls.MetroButton>(other, "btnBack").Theme);
            }
        }
    }

    [Fact] // the state saved is the program's state, and the saved state comes back on the next start
    public void ApplicationStateIsSavedAndComesBack()
    {
        string file = Path.Combine(Path.GetTempPath(), $"alberia-state-{Process.GetCurrentProcess().Id}.xml");
        AppConfigManager.Configuration.ApplicationStateFileName = file;
        using (var main = new MainForm())
        {
            main.GetType().GetField("_initialized", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(main, true);
            ProgramControlGlobal.GlobalState = new ApplicationState { UserLevel = ApplicationState.PriviledgeLevel.Admin };
            Call(main, "SaveApplicationState");
            ProgramControlGlobal.GlobalState = new ApplicationState();
            Call(main, "ApplyPreviousApplicationState");
            Assert.Equal(ApplicationState.PriviledgeLevel.Admin, ProgramControlGlobal.GlobalState.UserLevel);
        }
        ProgramControlGlobal.GlobalState = new ApplicationState();
        File.Delete(file);
    }
}
