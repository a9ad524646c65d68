/*
 * Runs the start screen and brings up every subsystem. On load it stops if another copy is
 * running. It then loads settings and the look of the forms and builds the location controller,
 * choosing a local loopback server or a serial port by configuration. It also builds the RFID
 * reader, database, maps and connectivity objects and bundles them into one IOContainer, which it
 * shares with the settings form, the hardware status panel, the operator form and the global state
 * before starting them. A one-shot startup timer restores saved state and logs out of admin mode.
 * The reader's first Idle state starts the database core and the operator's boat movement.
 */
using ZalraRex;
using RenroVo.Zalrero.TagStructure;
using GoogleMapsHelper;
using MetroFramework;
using MetroFramework.Components;
using MetroFramework.Forms;
using RenleTro.Zalrero.Core;
using RenleTro.ZalreRo.RFID;
using static LocationControllerDriver.LocationController;
using AlbeRia.Properties;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Windows.Forms;
using Westwind.Utilities;
using LocationControllerDriver;
using MetroFramework.Controls;
using System.Security.Policy;
using System.Runtime.InteropServices;
using System.Configuration;
using System.Reflection;
using System.Text.RegularExpressions;

namespace AlbeRia
{
    public partial class MainForm : MetroForm
    {
        /// <summary>
        /// Button captions that ChangeLogInState swaps on the Log In button as the user logs in or
        /// out.
        /// </summary>
        private const string LOGIN_STRING = "Log In";
        private const string LOGOUT_STRING = "Log Out";

        /// <summary>
        /// Set only by the startup tick, just before saved state is applied; SaveApplicationState
        /// returns without writing while this is false.
        /// </summary>
        private bool _initialized;
        /// <summary>
        /// Holds every hardware and service object built in MainForm_Load; it stays null if loading
        /// fails before it is created, which FormClosing checks before calling ShutdownAll.
        /// </summary>
        private IOContainer _ioContainer;
        /// <summary>
        /// Zero for a normal run; startup and reader-state failures set it to -1 or an HResult, and
        /// any nonzero value skips the exit confirmation in FormClosing.
        /// </summary>
        private int _exitCode;
        /// <summary>
        /// Built once in MainForm_Load and also handed to the hardware status control; the Main
        /// button and the first Idle reader state both act on it.
        /// </summary>
        public OperatorInterfaceForm _operatorInterfaceForm;
        private SettingsDebugForm _settingsDebugForm;

        public MainForm()
        {
            InitializeComponent();
            BorderStyle = MetroFormBorderStyle.FixedSingle;
            ShadowType = MetroFormShadowType.AeroShadow;
            // Zero marks a normal exit until a failure handler overwrites it.
            _exitCode = 0;
        }

        /// <summary>
        /// Objects are created and wired into the container and forms before any of them is
        /// started. This way the reader's state handler, which uses _ioContainer and
        /// _operatorInterfaceForm, finds both set. Any exception shows a dialog, sets the exit code
        /// and exits the application.
        /// </summary>
        private void MainForm_Load(object sender, EventArgs e)
        {
            //make sure we have a valid config manager before proceeding
            AppConfigManager.Initialize();

            // A non-null result is another process with the same name; DoInitSettingsAndStyle runs
            // the same check again.
            Process runningInstance = RunningInstance();
            if (runningInstance != null)
            {
                MetroMessageBox.Show(this, "Another instance of this program is already running.", "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Application.Exit does not stop the code below, so loading ends here with a
                // return.
                System.Windows.Forms.Application.Exit();
                return;
            }

            // Any exception from building or starting a subsystem lands in the catch below, which
            // ends the application.
            try
            {
                DoInitSettingsAndStyle();

                #region Use controller for location (either loopback driver or actual controller)

                // Assigned in exactly one of the two branches below, so it is never null after
                // this region.
                LocationController rgsController = null;

                //location buffer size
                int maxSampleCount = AppConfigManager.Configuration.LocationBufferSize;
                // The loopback branch feeds the controller fixed coordinates from a local server
                // on the configured port; the other branch reads a device on a serial port.
                if (AppConfigManager.Configuration.LocationLoopbackEnabled)
                {
                    //Since the location is from a consistent location, lets get that address now
                    string loopbackAddress = AppConfigManager.Configuration.LocationLoopbackIPAddress;
                    int loopbackPort = AppConfigManager.Configuration.LocationLoopbackPort;

                    //the controller will require that this is running already
                    LocationLoopbackServer server = new LocationLoopbackServer(loopbackPort);
                    //configure the server
                    server.Latitude = AppConfigManager.Configuration.ZalreRoImageCenterLatitude;
                    server.Longitude = AppConfigManager.Configuration.ZalreRoImageCenterLongitude;
                    // Sets how often, in milliseconds, the loopback server sends the fixed
                    // position.
                    server.UpdateFrequency = AppConfigManager.Configuration.LocationLoopbackUpdateFrequencyMS;
                    server.Start();

                    //now create the controller
                    rgsController = new TAIPLocationController("Location Controller", maxSampleCount, loopbackAddress, loopbackPort);
                }
                else
                {
                    string locationServerSerialPort = AppConfigManager.Configuration.LocationServerSerialPort;
                    int locationServerBaudRate = AppConfigManager.Configuration.LocationServerBaudRate;
                    // Opens the configured serial port at the configured baud rate with 8 data
                    // bits, no parity and one stop bit.
                    rgsController = new TAIPLocationController("DalveZa", maxSampleCount, locationServerSerialPort, locationServerBaudRate,
                        System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One);
                }


                #endregion

                #region Create rfid driver

                // The second argument is a debounce in milliseconds for lost-connection reports
                // from the reader.
                LLRPControl rfidReader =
                    new LLRPControl(AppConfigManager.Configuration.RFIDReaderIPAddress,
                    AppConfigManager.Configuration.RFIDReaderConnectionLostDebounceMS);
                //register intent to listen for connection changes
                rfidReader.ConnectionStatusChanged += RfidReader_ConnectionStatusChanged;

                #endregion

                #region Antenna configuration
                double antennaPower = AppConfigManager.Configuration.RFIDReaderAntennaPowerDbm;
                int antennaSensitivity = AppConfigManager.Configuration.RFIDReaderAntennaSensitivity;
                int readTimeoutMs = AppConfigManager.Configuration.RFIDReaderAntennaReadTimeoutMS;
                int writeTimeoutMs = AppConfigManager.Configuration.RFIDReaderAntennaWriteTimeoutMS;
                #endregion

                #region Object listed database class
                // StartupCore is called on this object later, only when the reader first reaches
                // Idle.
                CoreDatabaseControl databaseControl = new CoreDatabaseControl();
                #endregion

                #region Create google maps api controller
                string apiKey = AppConfigManager.Configuration.APIMapsKey;
                // The configured key is passed straight to the maps controller.
                GoogleDynamicMapAPIController mapsController = new GoogleDynamicMapAPIController(apiKey);
                #endregion

                // create our zalrero tag rfid controller
                SmokerTagRFIDController tagRFIDController = new SmokerTagRFIDController(rfidReader, rgsController);

                // register the boat tracker state machine
                StateMachineBoatTracker stateMachineBoatTracker = new StateMachineBoatTracker(tagRFIDController, rgsController, databaseControl);

                //make a connectivity monitor
                InternetConnectivityMonitor connectivityMonitor = new InternetConnectivityMonitor(AppConfigManager.Configuration.ExternalIPAddressServer, 0);

                //register for reader state changes
                rfidReader.ReaderStateChange += rfidReader_ReaderStateChange;
                // The main button is enabled before the reader connects. It is enabled again when
                // the Idle state arrives.
                btnMainInterface.Enabled = true;

                //init forms
                _ioContainer = new IOContainer();
                // These seven objects are the shared set that the settings form, the hardware
                // status control and the operator form each receive through the same container.
                _ioContainer.Init(tagRFIDController, rfidReader, stateMachineBoatTracker, rgsController, databaseControl, mapsController, connectivityMonitor);
                _settingsDebugForm = new SettingsDebugForm();
                _settingsDebugForm.Init(_ioContainer);
                // Saved antenna settings go to the tracker's antenna, which hands them on to the reader.
                _settingsDebugForm.SettingsSavedEvent += e => { stateMachineBoatTracker.AntennaNumber = AppConfigManager.Configuration.RFIDReaderAntennaNumber;
                    stateMachineBoatTracker.AntennaPower = AppConfigManager.Configuration.RFIDReaderAntennaPowerDbm; };
                // The hardware status control gets the same container as the settings form.
                hardwareStatus.Init(_ioContainer);

                _operatorInterfaceForm = new OperatorInterfaceForm(_ioContainer, this);
                hardwareStatus._operatorInterfaceForm = _operatorInterfaceForm;

                // Published globally so code that reaches the subsystems through
                // ProgramControlGlobal sees the same objects.
                ProgramControlGlobal.IOSystem = _ioContainer;

                // Start everything
                rfidReader.Start();
                // The location controller is started after the reader, and the connectivity
                // monitor is started last.
                rgsController.Start();
                connectivityMonitor.Start();

                // Full screen removes the border, keeps the window above others and sizes it to
                // the primary screen's bounds.
                if (AppConfigManager.Configuration.ApplicationFullScreen)
                {
                    FormBorderStyle = FormBorderStyle.None;
                    TopMost = true;
                    WindowState = FormWindowState.Maximized;
                    Bounds = Screen.PrimaryScreen.Bounds;
                }

                // Both are centered horizontally here; the startup tick later moves the panel
                // again so it sits just below the button.
                ProgramControlGlobal.CenterControlInForm(this, pnlHardwareStatus, ProgramControlGlobal.CenterType.Horizontal);
                ProgramControlGlobal.CenterControlInForm(this, btnMainInterface, ProgramControlGlobal.CenterType.Horizontal);
                // The startup tick finishes the start once the form is up.
                tmrStartup.Enabled = true;
            }
            catch (Exception ex)
            {
                // Show the error dialog and get an exit code
                DialogResult errorResult = MetroMessageBox.Show(this, ex.Message, "AlbeRia Startup Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry($"MainForm_Load dialog result: {errorResult}", TraceLevel.Error, "System");
                // Contains is case-sensitive, so a message such as "Access to the port is denied."
                // gives exit code -1, while any other message gives the exception's HResult.
                if (ex.Message.Contains("denied"))
                {
                    _exitCode = -1;
                }
                else
                {
                    _exitCode = ex.HResult;
                }
                // Load returns after this; the close that follows has a reason other than
                // UserClosing, so no exit confirmation is shown.
                System.Windows.Forms.Application.Exit();
            }
        }

        /// <summary>
        /// The reader may raise this off the UI thread, so the call is re-posted with BeginInvoke
        /// and runs again on the UI thread. A connection while the form is visible clicks Main,
        /// which opens the operator form. A disconnection does nothing here.
        /// </summary>
        private void RfidReader_ConnectionStatusChanged(bool IsConnected)
        {
            if (this.InvokeRequired)
                this.BeginInvoke(new MethodInvoker(delegate
                {
                    this.RfidReader_ConnectionStatusChanged(IsConnected);
                }));
            else
            {
                // A connection reported while the form is still hidden is skipped here; the
                // startup tick checks IsConnected to cover that case.
                if (IsConnected && this.Visible)
                {
                    btnMainInterface.PerformClick();
                }
            }
        }

        /// <summary>
        /// Re-posts itself to the UI thread when needed, then acts only on the Idle state; any
        /// failure there ends the application with the exception's HResult.
        /// </summary>
        private void rfidReader_ReaderStateChange(LLRPControl sender, LLRPControl.CtrlState ReaderState)
        {
            if (this.InvokeRequired)
                this.BeginInvoke(new MethodInvoker(delegate
                {
                    rfidReader_ReaderStateChange(sender, ReaderState);
                }));
            else
            {
                try
                {
                    switch (ReaderState)
                    {
                        // Every state but Idle is ignored.
                        case LLRPControl.CtrlState.Initializing:
                        case LLRPControl.CtrlState.Running:
                        case LLRPControl.CtrlState.Faulted:
                        case LLRPControl.CtrlState.Stopped:
                        case LLRPControl.CtrlState.Reading:
                        case LLRPControl.CtrlState.ReadingForDiagnostics:
                            break;
                        case LLRPControl.CtrlState.Idle:
                            // Unsubscribe before starting the core so only the first Idle
                            // state runs startup. A later reconnect after a lost connection then
                            // does not call StartupCore or StartMoveBoat again.
                            _ioContainer.RFIDReader.ReaderStateChange -= this.rfidReader_ReaderStateChange;
                            // The reader's activation key is passed to the database core, so the
                            // reader must be connected and idle before the core starts.
                            _ioContainer.DatabaseControl.StartupCore(_ioContainer.RFIDReader.ActivationKey);
                            btnMainInterface.Enabled = true;
                            // Movement starts only after the core has started and the Main button
                            // is enabled again.
                            _operatorInterfaceForm.StartMoveBoat();
                            break;
                    }
                }
                catch (Exception ex)
                {
                    // Show the error dialog and get an exit code
                    DialogResult errorResult = MetroMessageBox.Show(this, ex.Message, "AlbeRia Startup Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    new TraceEntry($"rfidReader_ReaderStateChange dialog result: {errorResult}", TraceLevel.Error, "System");
                    // Unlike the load handler, this always uses the HResult, with no special case
                    // for "denied".
                    _exitCode = ex.HResult;
                    System.Windows.Forms.Application.Exit();
                }
            }
        }

        // Align the groupbox containing the rfid status
        // messages to the button above it
        // This has to run after the load event because the button's extents aren't fully loaded yet
        // in the constructor
        private void AlignGroupboxToButtons()
        {
            // With the designer values, the button sits at (323, 215) and is 845 by 197, and the
            // panel is 657 by 363. That gives a center X of 422 + 323 = 745, so gbx = 745 - 328 =
            // 417. The center Y is 215 + 197 + 181 + 10 = 603, so gby = 603 - 181 = 422. The
            // panel's top ends up 10 pixels below the button's bottom edge at 412.
            Point mainInterfaceLocation = btnMainInterface.Location;

            int mainInterfaceWidth = btnMainInterface.Width;

            int mainInterfaceHeight = btnMainInterface.Height;

            // x-cord of button plus half width is the center
            int gbCenterX = ((mainInterfaceWidth) / 2) + (mainInterfaceLocation.X);

            // y-cord of button plus button height plus half GB height is the center
            int gbCenterY = mainInterfaceLocation.Y + mainInterfaceHeight + (pnlHardwareStatus.Height / 2) + 10;

            // center - half width is x location
            int gbx = gbCenterX - ((pnlHardwareStatus.Width) / 2);
            int gby = gbCenterY - (pnlHardwareStatus.Height / 2);

            pnlHardwareStatus.Location = new Point(gbx, gby);
        }

        // Do some clean up on close down
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Only a user close with no error code asks for confirmation. An exit from
                // btnExit_Click or from a startup failure comes through as an application exit
                // call and skips the prompt, but it still shuts the subsystems down below.
                if (e.CloseReason == CloseReason.UserClosing && _exitCode == 0)
                {
                    bool validExit = ProgramControlGlobal.CheckExit(this, string.Empty);
                    if (!validExit)
                    {
                        e.Cancel = true;

                        return;
                    }
                }
                // Subsystems are shut down only when the close goes ahead.
                if (!e.Cancel)
                {
                    // Close all subsystems
                    if (_ioContainer != null)
                    {
                        _ioContainer.ShutdownAll();
                    }
                }
            }
            catch (Exception ex)
            {
                // Shutdown errors are only traced and not rethrown, so the form still closes.
                new TraceEntry($"Error Shutting Down: {ex.Message}", TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Attached to the Log In button only while an admin is logged in; the startup tick also
        /// calls it directly to drop any restored admin level.
        /// </summary>
        private void btnLogout_Click(object sender, EventArgs e)
        {
            ChangeLogInState(false);
        }

        /// <summary>
        /// An admin who is already logged in gets no dialog. When credentials are not required, no
        /// dialog is shown and result stays OK, so the first test passes and the user logs in.
        /// Otherwise either the engineer or the admin password grants the same Admin level.
        /// </summary>
        private void btnLogin_Click(object sender, EventArgs e)
        {
            DialogResult result = DialogResult.OK;

            // get the password to enter data into the readers
            if (IsAdminLoggedIn())
                return;

            MetroPasswordDialog passwordDialog = new MetroPasswordDialog();

            ProgramControlGlobal.SetStyle(passwordDialog, ApplicationData.Style);
            ProgramControlGlobal.SetTheme(passwordDialog, ApplicationData.Theme);

            bool requireCredentials = AppConfigManager.Configuration.RequireCredentials;
            if (requireCredentials)
                result = passwordDialog.ShowDialog();

            // Cancelling the dialog leaves the login state unchanged and shows no error.
            if (result == DialogResult.Cancel)
                return;

            if ((!requireCredentials || passwordDialog.GetPassword() == AppConfigManager.Configuration.EngineerPassword) ||
                passwordDialog.GetPassword() == AppConfigManager.Configuration.AdminPassword)
            {
                // do the login here
                ChangeLogInState(true);
            }
            else
            {
                MetroMessageBox.Show(this, "Invalid Password Entered", "Invalid Password", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Changes the settings button, the user level, the button caption and the Click handler
        /// together. The early return keeps two calls for the same state from swapping the handlers
        /// twice.
        /// </summary>
        private void ChangeLogInState(bool state)
        {
            if ((state && IsAdminLoggedIn()) ||
                (!state && !IsAdminLoggedIn())) return; // already logged in/logged out

            // if they aren't an admin then don't allow them to navigate to the settings form
            btnSettings.Visible = state;
            // This level lives in the global state, so it is what SaveApplicationState writes to
            // file and what IsAdminLoggedIn reads.
            ProgramControlGlobal.GlobalState.UserLevel = state ? ApplicationState.PriviledgeLevel.Admin : ApplicationState.PriviledgeLevel.Operator;

            // if we are an admin, then change what we are going to do
            btnLogIn.Text = state ? LOGOUT_STRING : LOGIN_STRING;

            // If the user just logged in, change the calls
            if (state)
            {
                // After login the same button runs the logout handler, and the reverse happens
                // after logout.
                btnLogIn.Click -= btnLogin_Click;
                btnLogIn.Click += btnLogout_Click;
            }
            else
            {
                btnLogIn.Click += btnLogin_Click;
                btnLogIn.Click -= btnLogout_Click;
            }
        }

        /// <summary>
        /// The timer is enabled at the end of MainForm_Load with the designer's default interval
        /// and turns itself off first, so this runs once. _initialized is set before saved state is
        /// applied so the saves inside that step are not skipped. The state is applied before
        /// logging out, so a restored Admin level is dropped.
        /// </summary>
        private void tmrStartup_Tick(object sender, EventArgs e)
        {
            // Log out of privileged mode
            tmrStartup.Enabled = false;
            _initialized = true;
            ApplyPreviousApplicationState();
            btnLogout_Click(this, EventArgs.Empty);
            // Runs here, after the form is shown, because the button's position and size are final
            // only then.
            AlignGroupboxToButtons();

            // Covers a connection that was made before the form became visible, which
            // RfidReader_ConnectionStatusChanged skips.
            if (_ioContainer.RFIDReader.IsConnected)
            {
                btnMainInterface.PerformClick();
            }
        }

        #region Helpers

        private void DoInitSettingsAndStyle()
        {
            Process runningInstance = RunningInstance();
            if (runningInstance != null)
            {
                MetroMessageBox.Show(this, "Another instance of this program is already running.", "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                System.Windows.Forms.Application.Exit();
                return;
            }

            bool settingsLoaded = false;
            try
            {
                try
                {
                    // A TraceException from loading means defaults are used and a warning names
                    // the file to copy; any other exception falls to the outer catch and exits.
                    SettingsManager.LoadSettings();
                    settingsLoaded = true;
                }
                catch (TraceException)
                {
                    string friendlyName = AppDomain.CurrentDomain.FriendlyName;
                    // Remove ".exe" regardless of case to get the bare program name, so
                    // "AlbeRia.EXE" becomes "AlbeRia". Regex.Escape is needed because an unescaped
                    // "." would match any character.
                    string appName = Regex.Replace(friendlyName, Regex.Escape(".exe"), "", RegexOptions.IgnoreCase);
                    MetroMessageBox.Show(this, $"Failed to load user settings file {appName}.config. Falling back on default settings. " +
                                               $"To silence this message, copy {appName}.exe.config to {appName}.config in the program directory",
                        "Failed To Load User Settings File", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    settingsLoaded = false;
                }

                // Theme and style names are looked up in their tables. An unknown name shows the
                // valid keys joined by the configured separator, then falls back to Light or Blue
                // and writes that fallback into the configuration.
                string themeString = AppConfigManager.Configuration.ApplicationTheme;
                if (ApplicationData.ValidThemes.ContainsKey(themeString))
                {
                    ApplicationData.Theme = ApplicationData.ValidThemes[themeString];
                }
                else
                {
                    MetroMessageBox.Show(this, $"Invalid application theme \"{themeString}\" (valid choices are " +
                        $"{string.Join(AppConfigManager.Configuration.ItemSeparator, ApplicationData.ValidThemes.Select(x => x.Key).ToArray())})");
                    AppConfigManager.Configuration.ApplicationTheme = MetroThemeStyle.Light.ToString();
                    ApplicationData.Theme = MetroThemeStyle.Light;
                }

                string styleString = AppConfigManager.Configuration.ApplicationStyle;
                if (ApplicationData.ValidStyles.ContainsKey(styleString))
                {
                    ApplicationData.Style = ApplicationData.ValidStyles[styleString];
                }
                else
                {
                    MetroMessageBox.Show(this, $"Invalid application style \"{styleString}\" (valid choices are " +
                        $"{string.Join(AppConfigManager.Configuration.ItemSeparator, ApplicationData.ValidStyles.Select(x => x.Key).ToArray())})");
                    AppConfigManager.Configuration.ApplicationStyle = MetroColorStyle.Blue.ToString();
                    ApplicationData.Style = MetroColorStyle.Blue;
                }

                Style = ApplicationData.Style;
                metroStyleManager.Style = ApplicationData.Style;

                // Settings are written back only when they were read from the user file, so the
                // fallbacks above are saved only in that case.
                if (settingsLoaded)
                    SettingsManager.SaveSettings();

                // Applies the chosen style and theme to the form's direct child controls.
                SetApplicationStyle();
                SetApplicationTheme();

                // Lets the form see key events before the focused control does.
                KeyPreview = true;
            }
            catch (Exception ex)
            {
                // Any other startup failure here shows an error and exits the application.
                MetroMessageBox.Show(this, $"Error: {ex.Message}", "Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                System.Windows.Forms.Application.Exit();
            }
        }

        /// <summary>
        /// Does nothing before the startup tick. On a failed write it shows a warning with the
        /// error text and keeps the current global state.
        /// </summary>
        private void SaveApplicationState()
        {
            if (!_initialized) return;

            ApplicationState newState = ProgramControlGlobal.GlobalState;
            string errorMessage = String.Empty;
            string appStateFilePath = AppConfigManager.Configuration.ApplicationStateFileName;
            bool success = newState.SaveToFile(appStateFilePath, ref errorMessage);
            if (success)
            {
                // The object saved is the global state itself, so it stays the global state.
                ProgramControlGlobal.GlobalState = newState;
            }
            else
            {
                DialogResult result = MetroMessageBox.Show(this, $"Failed to save application state to file \"{appStateFilePath}\" (Error: {errorMessage}). " +
                                                                 $"If this is the first time opening this application, ignore this message.", "Failed To Save Application State",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// If the file is missing, the current state is saved to create it. If loading fails and
        /// returns null, a warning is shown and the current state is saved over the file. Otherwise
        /// the loaded state replaces the global one.
        /// </summary>
        private void ApplyPreviousApplicationState()
        {
            string errorMessage = String.Empty;
            string appStateFilePath = AppConfigManager.Configuration.ApplicationStateFileName;

            //first check if we even have a valid appState file to load initial state from
            if (!File.Exists(appStateFilePath))
            {
                SaveApplicationState();
                return;
            }

            // try to load the file
            ApplicationState previousState = ApplicationState.LoadFromFile(appStateFilePath, ref errorMessage);

            if (previousState == null)
            {
                DialogResult result = MetroMessageBox.Show(this,
                    $"Failed to load previous application state from file \"{appStateFilePath}\" (Error: {errorMessage})",
                    "Failed To Load Application State", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // we couldn't get a previous state, or we don't have one, so save the new one
                SaveApplicationState();
            }
            else
            {
                ProgramControlGlobal.GlobalState = previousState;
            }
        }

        // This function identifies if the application is already running
        private static Process RunningInstance()
        {
            Process current = Process.GetCurrentProcess();
            Process[] processes = Process.GetProcessesByName(current.ProcessName);

            // Loop through the running processes in with the same name
            foreach (Process process in processes)
            {
                // Ignore the current process
                if (process.Id == current.Id) continue;
                // Make sure that the process is running from the exe file.
                if (Assembly.GetExecutingAssembly().Location.Replace("/", "\\") !=
                    current.MainModule.FileName) continue;
                // Return the other process instance.
                return process;
            }

            //No other instance was found, return null.
            return null;
        }

        private void SetApplicationTheme()
        {
            Theme = ApplicationData.Theme;
            // Covers the form's direct child controls: the buttons, the status panel and the
            // header picture box.
            foreach (Control control in Controls)
            {
                ProgramControlGlobal.SetTheme(control, ApplicationData.Theme);
            }
        }

        private void SetApplicationStyle()
        {
            Style = ApplicationData.Style;
            foreach (Control control in Controls)
            {
                ProgramControlGlobal.SetStyle(control, ApplicationData.Style);
            }
        }

        /// <summary>
        /// Returns 0 for a normal run, -1 for a startup message containing "denied", and otherwise
        /// the HResult of the failing exception.
        /// </summary>
        public int GetExitCode()
        {
            return _exitCode;
        }

        /// <summary>
        /// Reads the global user level, so an Admin level restored from the state file counts until
        /// the startup tick logs out.
        /// </summary>
        public bool IsAdminLoggedIn()
        {
            return ProgramControlGlobal.GlobalState.UserLevel == ApplicationState.PriviledgeLevel.Admin;
        }

        #endregion
        #region UI Actions

        /// <summary>
        /// CheckExit decides whether to quit; if it does, the resulting close skips a second prompt
        /// in FormClosing.
        /// </summary>
        private void btnExit_Click(object sender, EventArgs e)
        {
            bool validExit = ProgramControlGlobal.CheckExit(this, string.Empty);
            if (validExit)
            {
                System.Windows.Forms.Application.Exit();
            }
        }

        private void btnAbout_Click(object sender, EventArgs e)
        {
            // The dialog shows the configured RFID station name and takes the current style and
            // theme from the application data.
            AboutBox aboutBox = new AboutBox();
            ProgramControlGlobal.SetStyleAndThemeFromAppData(aboutBox);
            aboutBox.Description = $"RFID Station Name: {AppConfigManager.Configuration.RFIDStationName}";
            aboutBox.ShowDialog(this);
        }

        /// <summary>
        /// Wired to the Main button in the designer, and also run through PerformClick when the
        /// reader connects.
        /// </summary>
        private void btnMoveBoat_Click(object sender, EventArgs e)
        {
            ProgramControlGlobal.NavigateToForm(this, _operatorInterfaceForm);
        }

        /// <summary>
        /// Reachable only while an admin is logged in, because ChangeLogInState shows the settings
        /// button only in that state.
        /// </summary>
        private void btnSettings_Click(object sender, EventArgs e)
        {
            ProgramControlGlobal.NavigateToForm(this, _settingsDebugForm);
        }

        private void hardwareStatus_Load(object sender, EventArgs e)
        {

        }

        #endregion
    }
}
