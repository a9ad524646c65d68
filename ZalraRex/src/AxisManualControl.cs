/*
 * A user control for driving one motion axis by hand: it jogs while a button is held, runs
 * absolute or relative moves and homing, sets a velocity percentage, and shows the axis's
 * position, velocity and any I/O status indicators. Init must be called first, since every handler
 * uses the stored axis. Home and move clicks subscribe one-shot completion and error handlers just
 * before starting motion, and those handlers remove themselves when they run. Stop, jog and Cancel
 * remove them early, so an interrupted motion raises no dialog. Axis events can arrive off the UI
 * thread, so the handlers marshal their work through BeginInvoke.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using MetroFramework;

namespace ZalraRex
{

    public partial class AxisManualControl : UserControl
    {
        /// <summary>
        /// Set only by Init; until then every handler that touches the axis would throw a
        /// NullReferenceException.
        /// </summary>
        private IMotionAxis _axis;
        /// <summary>
        /// When true, the control pushes fresh position and velocity readings itself after a stop,
        /// a completed motion or a velocity change, rather than waiting for the axis to report
        /// them.
        /// </summary>
        private bool _updateAxisInfoManually;

        public AxisManualControl()
        {
            InitializeComponent();
        }

        public void Init(IMotionAxis axis)
        {
            // The 250 ms enable-check timer only starts here, so the control's Enabled state
            // tracks the axis only after Init has run.
            _axis = axis;
            groupBoxAxisManualControl.Text = _axis.Name + " Manual Control";

            // Units
            lblPositionUnits.Text = _axis.PositionUnits;
            lblMoveUnits.Text = _axis.PositionUnits;
            lblVelocityUnits.Text = _axis.VelocityUnits;

            //Update axis params whenever the axis reports new values
            _axis.MotionAxisParameterUpdateEvent += _axis_MotionAxisParameterUpdateEvent;

            //check enable every 250 milliseconds
            tmrEnableCheck.Enabled = true;

            //Update limits on buttons
            numericUpDownMoveUnits.Maximum = (decimal)_axis.PositiveLimit;
            // Absolute move is the default radio choice, so the entry range starts as the axis
            // travel limits.
            numericUpDownMoveUnits.Minimum = (decimal)_axis.NegativeLimit;
        }
        public void Init(IMotionAxis axis, bool ManuallyUpdateAxisInfo)
        {
            // Stored before Init runs, so the flag is already in place when the first motion or
            // update handler runs.
            _updateAxisInfoManually = ManuallyUpdateAxisInfo;
            Init(axis);
        }

        // Use this to add IO to the AxisManualControl
        public void AddInputPoint(InputPoint Input)
        {
            // After each addition, every indicator in the box is resized to share the space again.
            gpBoxIO.Controls.Add(new StatusIndicator(Input));
            AlignIOBoxStatusIndicators();
        }

        public void AddOutputPoint(OutputPoint Output)
        {
            gpBoxIO.Controls.Add(new StatusIndicator(Output));
            AlignIOBoxStatusIndicators();
        }

        public void AddOutputPoint(OutputPoint Output, bool UseButton)
        {
            gpBoxIO.Controls.Add(new StatusIndicator(Output, UseButton));
            AlignIOBoxStatusIndicators();
        }
        public void AddActionStatusUpdater(IActionStatusUpdater ActionStatusUpdater)
        {
            gpBoxIO.Controls.Add(new StatusIndicator(ActionStatusUpdater));
            AlignIOBoxStatusIndicators();
        }

        /// <summary>
        /// Splits the box height, less 10 pixels, evenly by integer division. With the designer
        /// height of 237 and three indicators, each gets 227 / 3 = 75. The box must hold only
        /// StatusIndicator controls, because the loop casts each one.
        /// </summary>
        private void AlignIOBoxStatusIndicators()
        {
            //share the box height evenly between all IO indicators
            int height = (gpBoxIO.Height - 10) / gpBoxIO.Controls.Count;
            foreach (StatusIndicator indicator in gpBoxIO.Controls)
            {
                // Half the box width goes to the address part: 218 / 2 = 109 at the designer size.
                indicator.AddressWidth = gpBoxIO.Width/2;
                indicator.Height = height;
            }
        }
    
        public IMotionAxis Axis { get { return _axis; } }

        public bool HideCommandMoveControls
        {
            // Set-only: true hides the whole Command Move group, including the Home button.
            set { gpBoxCommandMove.Visible = !value; }
        }

        public void Cancel()
        {
            // Detaches all three one-shot handlers before stopping, so the stop raises no
            // completion dialog. The parameter-update subscription from Init stays attached.
            _axis.HomeCompleteEvent -= _axis_HomeCompleteEvent;
            _axis.MotionCompleteEvent -= _axis_MotionCompleteEvent;
            _axis.ErrorEvent -= _axis_ErrorEvent;
            _axis.Stop();
        }

        private void _axis_ErrorEvent(IEventArgs e)
        {
            // Cancels first, so a completion event arriving after the error shows no second
            // dialog.
            Cancel();

            if (InvokeRequired)
            {
                // The text passed here gets " Failed" or " Completed" and the axis name appended.
                // For example, a description of "Timeout" with IsError true reads "Timeout. Motion
                // Failed for " plus the axis name.
                BeginInvoke(new ShowAxisManualControlMessageBoxDelegate(ShowAxisManualControlMessageBox), new object[] { e.Description + ". Motion", e.IsError });
            }
            else
            {
                ShowAxisManualControlMessageBox(e.Description + ". Motion", e.IsError);
            }
        }

        public Image StopButtonImage
        {
            set
            {
                btnStop.Image = value;
                // The caption is cleared so that only the image shows on the button; the two jog
                // setters below do the same.
                btnStop.Text = "";
            }
        }
        public Image MovePositiveButtonImage
        {
            set
            {
                btnJogPositive.Image = value;
                btnJogPositive.Text = "";
            }
        }
        public Image MoveNegativeButtonImage
        {
            set
            {
                btnJogNegative.Image = value;
                btnJogNegative.Text = "";
            }
        }

        private void _axis_HomeCompleteEvent(MotionCompleteEventArgs e)
        {
            // Both handlers remove themselves, so each Home click yields at most one dialog.
            _axis.ErrorEvent -= _axis_ErrorEvent;
            _axis.HomeCompleteEvent -= _axis_HomeCompleteEvent;

            if (InvokeRequired)
            {
                BeginInvoke(new ShowAxisManualControlMessageBoxDelegate(ShowAxisManualControlMessageBox), new object[] { "Home", e.IsError });
            }
            else
            {
                ShowAxisManualControlMessageBox("Home", e.IsError);
            }

            if (_updateAxisInfoManually)
            {
                // Synthesizes an update event from the axis's actual readings so the displayed
                // values reflect the final state.
                _axis_MotionAxisParameterUpdateEvent(new MotionAxisParameterUpdateEventArgs(_axis.ActualPosition, _axis.ActualVelocity));
            }
        }

        private void _axis_MotionCompleteEvent(MotionCompleteEventArgs e)
        {
            _axis.ErrorEvent -= _axis_ErrorEvent;
            _axis.MotionCompleteEvent -= _axis_MotionCompleteEvent;

            if (InvokeRequired)
            {
                BeginInvoke(new ShowAxisManualControlMessageBoxDelegate(ShowAxisManualControlMessageBox), new object[] { "Motion", e.IsError });
            }
            else
            {
                ShowAxisManualControlMessageBox("Motion", e.IsError);
            }

            if (_updateAxisInfoManually)
            {
                _axis_MotionAxisParameterUpdateEvent(new MotionAxisParameterUpdateEventArgs(_axis.ActualPosition, _axis.ActualVelocity));
            }

            // Stops the axis after each commanded move completes, after the dialog and refresh
            // have been queued.
            _axis.Stop();
        }

        private void ShowAxisManualControlMessageBox(string motion, bool isError)
        {
            // The checkbox starts checked, so dialogs show unless the user turns them off. A
            // success uses the Warning icon and a failure uses the Error icon.
            if (chkbxMotionComplete.Checked)
            {
                MetroMessageBox.Show(this, motion + (isError ? " Failed" : " Completed") + " for " + _axis.Name, motion + (isError ? " Failed" : " Completed"), MessageBoxButtons.OK, isError ? MessageBoxIcon.Error : MessageBoxIcon.Warning);
            }
        }

        private void _axis_MotionAxisParameterUpdateEvent(MotionAxisParameterUpdateEventArgs e)
        {
            if (InvokeRequired)
            {
                // Any thread may raise the axis event; BeginInvoke queues the UI update without
                // blocking the caller.
                BeginInvoke(new UpdateMotionParamsDelegate(UpdateAxisParams), new object[] { e });
            }
            else
            {
                UpdateAxisParams(e);
            }
        }

        private void UpdateAxisParams(MotionAxisParameterUpdateEventArgs parameters)
        {
            try
            {
                txtCurrentPosition.Text = parameters.Position.ToString();
                txtCurrentVelocity.Text = parameters.Velocity.ToString();
                // The slider is filled in from the axis only while it sits at 0, so a nonzero
                // value the user has chosen is never overwritten. For example, a velocity of 25
                // with MaxVelocity 50 sets it to 50.
                if(trackBarVelocity.Value == 0)
                {
                    this.trackBarVelocity.Value = (int)(100.0 * parameters.Velocity / _axis.MaxVelocity);
                }
            }
            catch (Exception ex)
            {
                // Any failure, such as a computed percentage outside the slider's 0–100 range,
                // ends all further display updates for this control.
                _axis.MotionAxisParameterUpdateEvent -= _axis_MotionAxisParameterUpdateEvent;
                MetroMessageBox.Show(this, string.Format("Axis: {0} Error: {1}", _axis.Name, ex.Message), string.Format("Axis: {0} Error", _axis.Name));
            }
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            Stop();
        }
        private void tbarVelocityPercent_Scroll(object sender, EventArgs e)
        {
            // Sends the slider value as a whole percentage from 0 to 100.
            _axis.SetCommandedVelocityPercent(trackBarVelocity.Value);

            if (_updateAxisInfoManually)
            {
                _axis_MotionAxisParameterUpdateEvent(new MotionAxisParameterUpdateEventArgs(_axis.ActualPosition, _axis.ActualVelocity));
            }
        }

        private void btnHome_Click(object sender, EventArgs e)
        {
            if (!IsObstructed())
            {
                // Subscribes before calling Home so that a completion or error raised during the
                // call is not missed.
                _axis.ErrorEvent += _axis_ErrorEvent;
                _axis.HomeCompleteEvent += _axis_HomeCompleteEvent;
                _axis.Home();
            }
        }

        private void btnGoCommandMove_Click(object sender, EventArgs e)
        {
            if (!IsObstructed())
            {
                _axis.ErrorEvent += _axis_ErrorEvent;
                _axis.MotionCompleteEvent += _axis_MotionCompleteEvent;
                if (rdbtnAbsMove.Checked)
                {
                    // The decimal entry is converted to double. For an absolute move it is a
                    // target position; for a relative move it is a distance.
                    _axis.AbsoluteMove((double)this.numericUpDownMoveUnits.Value);
                }
                else
                {
                    _axis.RelativeMove((double)this.numericUpDownMoveUnits.Value);
                }
            }
        }

        //This timer checks the value of _axis.IsEnabled every 250 milliseconds and sets a boolean, thereby disabling/enabling the axis manual control
        private void tmrEnableCheck_Tick(object sender, EventArgs e)
        {
            // Disabling the UserControl also disables every child control, so all buttons gray out
            // while the axis is not enabled.
            this.Enabled = _axis.IsEnabled;
        }
        private void btnJogNegative_MouseUp(object sender, MouseEventArgs e)
        {
            // Releasing either jog button stops the axis, so a jog lasts only as long as the mouse
            // button is held.
            Stop();
        }
        private void btnJogPositive_MouseUp(object sender, MouseEventArgs e)
        {
            Stop();
        }

        private void btnJogPositive_MouseDown(object sender, MouseEventArgs e)
        {
            // Drops any pending home or move completion handlers, since the jog takes over the
            // motion.
            _axis.HomeCompleteEvent -= _axis_HomeCompleteEvent;
            _axis.MotionCompleteEvent -= _axis_MotionCompleteEvent;

            if (!IsObstructed())
            {
                _axis.JogPositive();
            }
        }

        private void btnJogNegative_MouseDown(object sender, MouseEventArgs e)
        {
            _axis.HomeCompleteEvent -= _axis_HomeCompleteEvent;
            _axis.MotionCompleteEvent -= _axis_MotionCompleteEvent;

            if (!IsObstructed())
            {
                _axis.JogNegative();
            }
        }
        private void Stop()
        {
            _axis.HomeCompleteEvent -= _axis_HomeCompleteEvent;
            _axis.MotionCompleteEvent -= _axis_MotionCompleteEvent;
            _axis.Stop();
            
            if (_updateAxisInfoManually)
            {
                _axis_MotionAxisParameterUpdateEvent(new MotionAxisParameterUpdateEventArgs(_axis.ActualPosition, _axis.ActualVelocity));
            }
        }

        private bool IsObstructed()
        {
            if (_axis.CheckObstructed)
            {
                MetroMessageBox.Show(this, string.Format("Error: Axis {0} Obstruction Detected.", _axis.Name), "Error: Axis Obstruction", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Both radio buttons are wired here, so one switch fires this twice. The result is the
        /// same each time because only rdbtnAbsMove is read.
        /// </summary>
        private void rdbtnMoveType_CheckedChanged(object sender, EventArgs e)
        {
            if (rdbtnAbsMove.Checked)
            {
                numericUpDownMoveUnits.Maximum = (decimal)_axis.PositiveLimit;
                numericUpDownMoveUnits.Minimum = (decimal)_axis.NegativeLimit;

                // Want the numericUpDown to start at a valid Position - if 0 is < Min, use the min, else use 0
                numericUpDownMoveUnits.Value = (decimal)((0.0) < _axis.NegativeLimit ? _axis.NegativeLimit : 0.0);
            }
            else
            {
                // Relative moves are limited to a fixed ±100 units and start at zero distance.
                numericUpDownMoveUnits.Maximum = 100;
                numericUpDownMoveUnits.Minimum = -100;
                numericUpDownMoveUnits.Value = 0;
            }
        }
    }
}
