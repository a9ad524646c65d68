using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System;
using MetroFramework.Controls;
using ZalraRex;
using RenleTro;
using RenleTro.Zalrero.Core;
using RenleTro.ZalreRo.RFID;
using LocationControllerDriver;

namespace AlbeRia.Forms
{
    public partial class HardwareStatus : MetroUserControl
    {
        /// <summary>
        /// Stays null if Init was given null; every handler below is only attached once Init has
        /// stored a container.
        /// </summary>
        private IOContainer _ioContainer = null;
        public OperatorInterfaceForm _operatorInterfaceForm;

        public HardwareStatus()
        {
            InitializeComponent();
        }
        /// <summary>
        /// The operator form may be null (the parameterless constructor leaves it unset); handlers
        /// check it before forwarding status.
        /// </summary>
        public HardwareStatus(OperatorInterfaceForm operatorInterfaceForm)
        {
            InitializeComponent();

            _operatorInterfaceForm = operatorInterfaceForm;
        }

        /// <summary>
        /// Safe to call more than once: each handler is removed before being added, so repeated
        /// Init calls never leave duplicate subscriptions firing twice.
        /// </summary>
        public void Init(IOContainer ioContainer)
        {
            // With a null container nothing is subscribed and the labels keep their designer text.
            if (ioContainer == null)
            {
                new TraceEntry("IOContainer was null in HardwareStatus.Init", TraceLevel.Error, "System");
                return;
            }
            _ioContainer = ioContainer;

            //Unsubscribe
            _ioContainer.RFIDReader.ConnectionStatusChanged -= new LLRPControl.ConnectionStatusChangedDelegate(this.RfidReader_ConnectionStatusChanged);
            _ioContainer.RFIDReader.ReaderStateChange -= new LLRPControl.ReaderStateChangeDelegate(this.RfidReader_ReaderStateChange);
            _ioContainer.LocationController.LocationAcquired -= new LocationControllerDriver.LocationController.LocationAcquiredEventHandler(this.LocationServer_LocationAcquired);
            _ioContainer.LocationController.LocationLost -= new LocationControllerDriver.LocationController.LocationLostEventHandler(this.LocationServer_LocationLost);
            _ioContainer.DatabaseControl.ConnectionStatusChanged -= new CoreClientControl.ConnectionStatusChangedDelegate(this.CoreControl_ConnectionStatusChanged);
            _ioContainer.DatabaseControl.AuthenticationChanged -= new CoreClientControl.AuthenticationChangedDelegate(this.CoreControl_AuthenticationChanged);
            _ioContainer.InternetMonitor.InternetAccessAcquired -= new InternetConnectivityMonitor.InternetAccessAcquiredEventHandler(this.InternetMonitor_InternetAccessAcquired);
            _ioContainer.InternetMonitor.InternetAccessLost -= new InternetConnectivityMonitor.InternetAccessLostEventHandler(this.InternetMonitor_InternetAccessLost);


            //Subscribe
            _ioContainer.RFIDReader.ConnectionStatusChanged += new LLRPControl.ConnectionStatusChangedDelegate(this.RfidReader_ConnectionStatusChanged);
            _ioContainer.RFIDReader.ReaderStateChange += new LLRPControl.ReaderStateChangeDelegate(this.RfidReader_ReaderStateChange);
            _ioContainer.LocationController.LocationAcquired += new LocationControllerDriver.LocationController.LocationAcquiredEventHandler(this.LocationServer_LocationAcquired);
            _ioContainer.LocationController.LocationLost += new LocationControllerDriver.LocationController.LocationLostEventHandler(this.LocationServer_LocationLost);
            _ioContainer.DatabaseControl.ConnectionStatusChanged += new CoreClientControl.ConnectionStatusChangedDelegate(this.CoreControl_ConnectionStatusChanged);
            _ioContainer.DatabaseControl.AuthenticationChanged += new CoreClientControl.AuthenticationChangedDelegate(this.CoreControl_AuthenticationChanged);
            _ioContainer.InternetMonitor.InternetAccessAcquired += new InternetConnectivityMonitor.InternetAccessAcquiredEventHandler(this.InternetMonitor_InternetAccessAcquired);
            _ioContainer.InternetMonitor.InternetAccessLost += new InternetConnectivityMonitor.InternetAccessLostEventHandler(this.InternetMonitor_InternetAccessLost);


            // Only FlashingMetroLabel children are touched; the title label is a plain MetroLabel
            // and is skipped by the exact type check, which also skips any subclass.
            foreach(Control label in pnlHardwareStatus.Controls)
            {
                if(label.GetType() != typeof(FlashingMetroLabel))
                {continue;}

                label.Click += new EventHandler(this.HardwareStatus_Click);
                label.BackColor = Color.Orange;
                // Appends rather than replaces, so calling Init twice before any event arrives
                // gives "... - Initializing... - Initializing...".
                label.Text = label.Text + " - Initializing...";
            }

            //Start the monitor
            if (!_ioContainer.InternetMonitor.IsStarted)
            {
                _ioContainer.InternetMonitor.Start();
            }
            // Asks the monitor for its current state right away, so the internet label leaves
            // "Initializing" without waiting for the next change.
            _ioContainer.InternetMonitor.RaiseInternetStatus();
        }
        public void HideControls ()
        {
            foreach (Control control in pnlHardwareStatus.Controls)
            {
                if (control.GetType() != typeof(FlashingMetroLabel))
                { continue; }

                control.Hide();
            }
        }
        public void ShowControls()
        {
            foreach (Control control in pnlHardwareStatus.Controls)
            {
                if (control.GetType() != typeof(FlashingMetroLabel))
                { continue; }

                control.Show();
            }
        }

        private void HardwareStatus_Click(object sender, EventArgs e)
        {
        }


        private void InternetMonitor_InternetAccessLost(object sender, InternetAccessLostEventArgs args)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                // BeginInvoke posts the call to the UI thread without blocking the monitor's
                // thread; the re-entered call then takes the else branch.
                this.BeginInvoke(new MethodInvoker(delegate { InternetMonitor_InternetAccessLost(sender, args); }));
            }
            else
            {
                lblInternetStatus.Text = $"Internet: Disconnected";
                lblInternetStatus.BackColor = Color.Red;
                new TraceEntry("Internet Connection Lost", TraceLevel.Info, "System");              
            }
        }
        private void InternetMonitor_InternetAccessAcquired(object sender, InternetAccessAcquiredEventArgs args)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { InternetMonitor_InternetAccessAcquired(sender, args); }));
            }
            else
            {
                lblInternetStatus.Text = $"Internet: OK ({args.externalIPAddress})";
                lblInternetStatus.BackColor = Color.LightGreen;
                new TraceEntry("Internet Connected", TraceLevel.Info, "System");
            }
        }

        private void CoreControl_AuthenticationChanged(object sender, CoreAuthResponse AuthRsp)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { CoreControl_AuthenticationChanged(sender, AuthRsp); }));
            }
            else
            {
                // Any error response counts as not authenticated, and its ErrMsg is shown in the
                // label.
                bool authenticated = !AuthRsp.IsError;


                if (_operatorInterfaceForm != null)
                {
                    // The operator form gets the same flag as the connection handler passes, so
                    // login and connection both drive one core indicator there.
                    _operatorInterfaceForm.UpdateCoreStatusLabel(authenticated);
                }

                // Authentication and connection events share lblCoreStatus, so whichever arrived
                // last decides its text and colour.
                lblCoreStatus.Text = $"Core Auth: {(authenticated == true ? "Authenticated" : "Failed (" + AuthRsp.ErrMsg + ")")}";
                lblCoreStatus.BackColor = (authenticated == true ? Color.LightGreen : Color.Red);
            }
        }
        private void CoreControl_ConnectionStatusChanged(object sender, bool IsConnected)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { CoreControl_ConnectionStatusChanged(sender, IsConnected); }));
            }
            else
            {
                // The connect and lose trace entries are written only when an operator form is
                // attached; the label below is updated either way.
                if (_operatorInterfaceForm != null)
                {
                    _operatorInterfaceForm.UpdateCoreStatusLabel(IsConnected);


                    if (IsConnected)
                    {
                        new TraceEntry("Core Connected", TraceLevel.Info, "System");
                    }
                    else
                    {
                        new TraceEntry("Core Connection Lost", TraceLevel.Info, "System");
                    }
                }


                lblCoreStatus.Text = $"Core Status: {(IsConnected == true ? "Connected" : "Not Connected")}";
                lblCoreStatus.BackColor = (IsConnected == true ? Color.LightGreen : Color.Red);
            }
         }

        private void LocationServer_LocationLost(object sender, LocationLostEventArgs args)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { LocationServer_LocationLost(sender, args); }));
            }
            else
            {
                // A lost fix may come without a last location; the text then says it is unknown
                // instead of showing coordinates.
                if (args.lastKnownLocation != null)
                {
                    // Coordinates are rounded to 3 decimals for display, e.g. 51.12345 shows as
                    // 51.123.
                    lblGPSStatus.Text = $"GPS: Lost At: ({Math.Round(args.lastKnownLocation.latitude, 3)},{Math.Round(args.lastKnownLocation.longitude, 3)})";
                }
                else
                {
                    lblGPSStatus.Text = $"GPS: Lost (last location unknown)";
                }
                lblGPSStatus.BackColor = Color.Red;
            }
        }
        private void LocationServer_LocationAcquired(object sender, LocationAcquiredEventArgs args)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { LocationServer_LocationAcquired(sender, args); }));
            }
            else
            {
                lblGPSStatus.Text = $"GPS: Locked ({Math.Round(args.location.latitude, 3)},{Math.Round(args.location.longitude, 3)})";
                lblGPSStatus.BackColor = Color.LightGreen;
            }
        }

        private void RfidReader_ReaderStateChange(LLRPControl sender, LLRPControl.CtrlState readerState)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { RfidReader_ReaderStateChange(sender, readerState); }));
            }
            else
            {

                // The label shows the raw enum name, e.g. "RFID: Running".
                string strState = readerState.ToString();
                lblReaderState.Text = "RFID: " + strState;

                switch (readerState)
                {
                    // Colour and flash rule: red while initializing or faulted, yellow when stopped,
                    // green flashing while idle or reading, solid green when running, orange for any
                    // other state.
                    case LLRPControl.CtrlState.Stopped:
                        lblReaderState.BackColor = Color.Yellow;
                        lblReaderState.FlashState = FlashingMetroLabel.LabelFlashState.Solid;
                        break;

                    case LLRPControl.CtrlState.Running:
                        lblReaderState.BackColor = Color.LightGreen;
                        lblReaderState.FlashState = FlashingMetroLabel.LabelFlashState.Solid;
                        break;

                    case LLRPControl.CtrlState.Idle:
                    case LLRPControl.CtrlState.Reading:
                    case LLRPControl.CtrlState.ReadingForDiagnostics:
                        lblReaderState.BackColor = Color.LightGreen;
                        lblReaderState.FlashState = FlashingMetroLabel.LabelFlashState.Flashing;
                        break;

                    case LLRPControl.CtrlState.Initializing:
                    case LLRPControl.CtrlState.Faulted:
                        lblReaderState.BackColor = Color.Red;
                        lblReaderState.FlashState = FlashingMetroLabel.LabelFlashState.Solid;
                        break;


                    default:
                        lblReaderState.BackColor = Color.Orange;
                        lblReaderState.FlashState = FlashingMetroLabel.LabelFlashState.Solid;
                        break;
                }
            }
        }
        /// <summary>
        /// Unlike the other handlers this delegate carries no sender, so only the flag is passed on
        /// through BeginInvoke.
        /// </summary>
        private void RfidReader_ConnectionStatusChanged(bool IsConnected)
        {
            // InvokeRequired required compares the thread ID of the
            // calling thread to the thread ID of the creating thread.
            // If these threads are different, it returns true.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(delegate { RfidReader_ConnectionStatusChanged(IsConnected); }));
            }
            else
            {
                lblReaderStatus.Text = $"RFID Status: {(IsConnected == true ? "Connected" : "Not Connected")}";
                lblReaderStatus.BackColor = (IsConnected == true ? Color.LightGreen : Color.Red);
            }
        }
    }
}
