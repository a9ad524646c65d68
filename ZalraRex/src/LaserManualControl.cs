/*
 * Manual operator panel for one laser and its assist gas. Init connects the control to an ILaser
 * and, optionally, to a gas pressure input and a gas solenoid output. It subscribes to their
 * events and fills the display from their current state. Clicks on the indicator buttons and moves
 * of the power slider send commands back to the laser or solenoid. Events from the laser and I/O
 * points may arrive off the UI thread, so their handlers queue control updates with BeginInvoke.
 * Init must run before any click or scroll, because every handler uses _laser.
 */
using System;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class LaserManualControl : UserControl
    {
        private ILaser _laser;
        private InputPoint _assistGasPressureSensor;
        private OutputPoint _assistGasSolenoid;
        public LaserManualControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The pressure indicator is set from the sensor's present State here, so it is correct
        /// before any NewState event arrives. The _gasOn button needs this overload, because only
        /// it sets _assistGasSolenoid.
        /// </summary>
        public void Init(ILaser laser, InputPoint AssistGasPressureSensor, OutputPoint AssistGasSolenoid)
        {
            _assistGasSolenoid = AssistGasSolenoid;
            _assistGasSolenoid.NewState += _assistGasSolenoid_NewState;

            _assistGasPressureSensor= AssistGasPressureSensor;
            _assistGasPressureSensor.NewState+= _assistGasPressureSensor_NewState;

            _gasPressureSensor.ColorSelected = _assistGasPressureSensor.State ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Red;
            _gasPressureSensor.ButtonLabelText = _assistGasPressureSensor.State ? "OK" : "Too Low";
            Init(laser);
        }

        public void Init(ILaser laser)
        {
            _laser = laser;

            lblPowerUnits.Text = laser.LaserPowerUnits;

            // The cast in foreach requires every child of the group box to be a StatusIndicator.
            // The box height is split evenly, minus 5 px each: 180 / 5 - 5 = 31 px.
            foreach (StatusIndicator button in gpBoxLaserControl.Controls)
            {
                button.Height = gpBoxLaserControl.Height / (gpBoxLaserControl.Controls.Count) - 5;
                button.AddressWidth = 75;
            }

            // Convert.ToInt32 rounds to the nearest integer, with ties to even, so 42.5 becomes
            // 42. A value outside the slider's 0–100 range throws.
            trackBarPower.Value = Convert.ToInt32(_laser.LaserPower);
            txtCurrentPower.Text = trackBarPower.Value.ToString() + ".0";
            // Starts enabled, matching the designer's pressed "Enabled" indicator.
            _laser.LaserSoftwareEnable = true;

            _laser.UpdateLaserPowerEvent += _laser_UpdateLaserPowerEvent;
            _laser.LaserStatusEvent += _laser_LaserStatusEvent;
            _laser.LaserErrorEvent += _laser_LaserErrorEvent;
            // Called after the subscriptions so the status reply reaches _laser_LaserStatusEvent.
            _laser.GetStatus();
        }

        private void _assistGasSolenoid_NewState(int address, bool state)
        {
            // BeginInvoke queues the change on the UI thread without blocking the caller that
            // raised NewState.
            this.BeginInvoke(new MethodInvoker(() => { _gasOn.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Red;
                _gasOn.ButtonLabelText = state? "ON" : "OFF"; 
            }));
        }
        private void _assistGasPressureSensor_NewState(int address, bool state)
        {
            this.BeginInvoke(new MethodInvoker(() =>
            {
                _gasPressureSensor.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Red;
                _gasPressureSensor.ButtonLabelText = state ? "OK" : "Too Low";
            }));
        }

        private void _gasOn_StatusIndicatorStateChange(StatusIndicatorUpdateArgs e)
        {
            // Only writes the output; the _gasOn label and color change later, when the solenoid's
            // NewState event comes back.
            _assistGasSolenoid.State = _gasOn.IndicatorButtonPressed;
        }

        private void _softwareEnable_StatusIndicatorStateChange(StatusIndicatorUpdateArgs e)
        { 
            _laser.LaserSoftwareEnable = _softwareEnable.IndicatorButtonPressed;
            // Reads the property back after writing it, so the label shows what the laser object
            // reports.
            _softwareEnable.ButtonLabelText = _laser.LaserSoftwareEnable ? "Enabled" : "Disabled";
            _softwareEnable.ColorSelected = _laser.LaserSoftwareEnable ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Red;
        }

        private void _fireLaser_StatusIndicatorStateChange(StatusIndicatorUpdateArgs e)
        {
            try
            {
                // If the call throws, the label and color lines are skipped and the button is
                // released in the catch block.
                if (_fireLaser.IndicatorButtonPressed) _laser.TurnOnLaser(); else _laser.TurnOffLaser();
                _fireLaser.ButtonLabelText = _fireLaser.IndicatorButtonPressed ? "ON" : "OFF";
                _fireLaser.ColorSelected = _fireLaser.IndicatorButtonPressed ? StatusIndicator.Colors.Yellow : StatusIndicator.Colors.Red;
            }
            catch (Exception ex)
            {
                MetroFramework.MetroMessageBox.Show(this, "Error: " + ex.Message, _laser.Name + " Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                _fireLaser.IndicatorButtonPressed = false;
            }
        }

        private void _laser_LaserErrorEvent(IEventArgs e)
        {
            // Error events also refresh the status text; a message box is queued only when IsError
            // is set.
            _laser_LaserStatusEvent(e);
            if (e.IsError)
            {
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    MetroFramework.MetroMessageBox.Show(this, "Error: " + e.Description, _laser.Name + " Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }));
            }

        }

        private void SetIndicatorDisplay(string text)
        {
            _status.ButtonLabelText = text;
            // "Enabled" is tested first, so text that contains both words turns green.
            if (text.Contains("Enabled"))
            {
                _status.ColorSelected = StatusIndicator.Colors.Green; 
            }
            else if ((text.Contains("Firing")))
            {
                _status.ColorSelected = StatusIndicator.Colors.Yellow;
            }
            else
            {
                _status.ColorSelected = StatusIndicator.Colors.Red;
            }
        }

        private void _laser_LaserStatusEvent(IEventArgs e)
        {
            // Updates directly on the UI thread and queues them from any other thread.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    SetIndicatorDisplay(e.Description);
                }));
            }
            else
            {
                SetIndicatorDisplay(e.Description);
            }
        }

        private void _laser_UpdateLaserPowerEvent(double Power)
        {
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    // Uses the same ".0" suffix as Init, so 42 shows as "42.0".
                    txtCurrentPower.Text = Power.ToString() + ".0";
                }));
            }
            else
            {
                txtCurrentPower.Text = Power.ToString() + ".0";
            }
        }

        private void trackBarPower_Scroll(object sender, EventArgs e)
        {
            try
            {
                // Scroll fires at each step of a drag, so each step sends a new power. After an
                // error the slider stays where it is.
                _laser.LaserPower = trackBarPower.Value;
            }
            catch (Exception ex)
            {
                MetroFramework.MetroMessageBox.Show(this, "Error: " + ex.Message, _laser.Name + " Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

    }
}
