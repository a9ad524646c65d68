/*
 * A WinForms panel that lets an operator command a double-extend air cylinder and watch its three
 * position sensors. Init binds the cylinder, titles the panel, seeds the indicators and subscribes
 * to the sensor NewState events. Each sensor handler queues a green or gray color change onto the
 * UI thread. Go sends extend or retract based on the radio buttons, and can first subscribe to the
 * cylinder's completion event so that a dialog reports the outcome.
 */
using System;
using System.Windows.Forms;
using MetroFramework;

namespace ZalraRex
{
    /// <summary>
    /// Operator panel for one double-extend air cylinder; call Init once before use, since every
    /// handler dereferences the cylinder it stores.
    /// </summary>
    public class DoubleExtendAirCylinderManualControl : UserControl
    {
        /// <summary>
        /// Read only at click time, so changing it affects only later Go clicks, not a motion
        /// already running.
        /// </summary>
        private CheckBox chkboxMotionCompleteEvent;
        private GroupBox gpboxPosition;
        private RadioButton rdbtnRetract;
        private RadioButton rdbtnExtend;
        private GroupBox gpboxSensors;
        private StatusIndicator statusIndicatorExtendedOne;
        private StatusIndicator statusIndicatorExtendedTwo;
        private Button btnGo;
        private GroupBox gpboxName;
        private StatusIndicator statusIndicatorRetracted;
        /// <summary>
        /// Null until Init runs; every handler and btnGo_Click dereference it.
        /// </summary>
        private StateMachineDoubleExtendAirCylinder _AirCylinder;

        public DoubleExtendAirCylinderManualControl()
        {
            InitializeComponent();
        }

        public void Init(StateMachineDoubleExtendAirCylinder AirCylinder)
        {
            // The designer title is replaced; a cylinder named "Clamp" gives "Clamp Manual
            // Control".
            gpboxName.Text = AirCylinder.Name + " Manual Control";
            _AirCylinder = AirCylinder;
            // Indicators are seeded from the current input states so the panel is correct before
            // the first NewState event arrives.
            this.statusIndicatorRetracted.ColorSelected = AirCylinder.RetractedInput.State == false ? StatusIndicator.Colors.Gray : StatusIndicator.Colors.Green;
            this.statusIndicatorExtendedOne.ColorSelected = AirCylinder.ExtendedInputOne.State == false ? StatusIndicator.Colors.Gray : StatusIndicator.Colors.Green;
            this.statusIndicatorExtendedTwo.ColorSelected = AirCylinder.ExtendedInputTwo.State == false ? StatusIndicator.Colors.Gray : StatusIndicator.Colors.Green;

            // These subscriptions are never removed, so calling Init twice doubles every update
            // and the cylinder keeps a reference to this control.
            _AirCylinder.ExtendedInputOne.NewState += ExtendedInputOne_NewState;
            _AirCylinder.ExtendedInputTwo.NewState += ExtendedInputTwo_NewState;
            _AirCylinder.RetractedInput.NewState += RetractedInput_NewState;
        }

        private void btnGo_Click(object sender, EventArgs e)
        {
            try
            {
                // Subscribing on each click with the box checked can stack handlers if a click
                // comes before the previous completion fires.
                if (chkboxMotionCompleteEvent.Checked)
                {
                    // The handler is attached before the command is sent, so it is in place even
                    // if completion is raised during the call.
                    _AirCylinder.StateMachineCompleteEvent += _AirCylinder_StateMachineCompleteEvent;
                }
                // Only Extend is tested; every other state, including the designer default of
                // Retract checked, calls RetractCylinder.
                if (rdbtnExtend.Checked)
                {
                    _AirCylinder.ExtendCylinder();
                }
                else
                {
                    _AirCylinder.RetractCylinder();
                }
            }
            catch (Exception m)
            {
                // Detaching here stops a later completion from showing a dialog for this click's
                // failed command.
                _AirCylinder.StateMachineCompleteEvent -= _AirCylinder_StateMachineCompleteEvent;
                MetroMessageBox.Show(this, "Error: " + m.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Sensor events can arrive off the UI thread, so the update is marshalled with
        /// BeginInvoke.
        /// </summary>
        private void RetractedInput_NewState(int address, bool state)
        {
            // BeginInvoke throws if the handle is not created yet or the control is disposed;
            // those updates are dropped on purpose.
            try
            {
                this.BeginInvoke((MethodInvoker)(() =>
                {
                    // True maps to green and false to gray, the same mapping Init uses when
                    // seeding.
                    statusIndicatorRetracted.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Gray;
                }));
            }
            catch (Exception)
            {
                //Don't care
            }
        }

        private void ExtendedInputOne_NewState(int address, bool state)
        {
            try
            {
                this.BeginInvoke((MethodInvoker)(() =>
                {
                    statusIndicatorExtendedOne.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Gray;
                }));
            }
            catch (Exception)
            {
                //Dont care
            }
        }

        private void ExtendedInputTwo_NewState(int address, bool state)
        {
            try
            {
                this.BeginInvoke((MethodInvoker)(() =>
                {
                    statusIndicatorExtendedTwo.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Gray;
                }));
            }
            catch (Exception)
            {
                //Dont care
            }
        }

        /// <summary>
        /// The handler removes itself on the UI thread, so each checked Go shows at most one dialog
        /// per subscription.
        /// </summary>
        private void _AirCylinder_StateMachineCompleteEvent(IEventArgs e)
        {
            try
            {
                this.BeginInvoke((MethodInvoker)(() =>
                {
                    // The removal runs before the modal Show, so completions raised while the
                    // dialog is open no longer reach this handler.
                    _AirCylinder.StateMachineCompleteEvent -= _AirCylinder_StateMachineCompleteEvent;
                    // e.IsError picks both title and icon: "Error" with the error icon, otherwise
                    // "Complete" with the exclamation icon.
                    MetroMessageBox.Show(this, "Air Cylinder " + e.Description, e.IsError ? "Error" : "Complete", MessageBoxButtons.OK, e.IsError ? MessageBoxIcon.Error : MessageBoxIcon.Exclamation);
                }));
            }
            catch (Exception)
            {
                // When BeginInvoke throws, the queued removal never runs, so the handler is
                // detached directly on the calling thread.
                _AirCylinder.StateMachineCompleteEvent -= _AirCylinder_StateMachineCompleteEvent;
            }
        }

        /// <summary>
        /// Builds the layout and wires btnGo_Click; indicators start green and Retract starts
        /// checked until Init reseeds the indicators.
        /// </summary>
        private void InitializeComponent()
        {
            this.chkboxMotionCompleteEvent = new System.Windows.Forms.CheckBox();
            this.gpboxPosition = new System.Windows.Forms.GroupBox();
            this.rdbtnRetract = new System.Windows.Forms.RadioButton();
            this.rdbtnExtend = new System.Windows.Forms.RadioButton();
            this.gpboxSensors = new System.Windows.Forms.GroupBox();
            this.statusIndicatorRetracted = new ZalraRex.StatusIndicator();
            this.statusIndicatorExtendedOne = new ZalraRex.StatusIndicator();
            this.statusIndicatorExtendedTwo = new ZalraRex.StatusIndicator();
            this.btnGo = new System.Windows.Forms.Button();
            this.gpboxName = new System.Windows.Forms.GroupBox();
            this.gpboxPosition.SuspendLayout();
            this.gpboxSensors.SuspendLayout();
            this.gpboxName.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkboxMotionCompleteEvent
            // 
            this.chkboxMotionCompleteEvent.AutoSize = true;
            this.chkboxMotionCompleteEvent.Location = new System.Drawing.Point(160, 162);
            this.chkboxMotionCompleteEvent.Name = "chkboxMotionCompleteEvent";
            this.chkboxMotionCompleteEvent.Size = new System.Drawing.Size(168, 17);
            this.chkboxMotionCompleteEvent.TabIndex = 9;
            this.chkboxMotionCompleteEvent.Text = "Show Motion Complete Dialog";
            this.chkboxMotionCompleteEvent.UseVisualStyleBackColor = true;
            // 
            // gpboxPosition
            // 
            this.gpboxPosition.Controls.Add(this.rdbtnRetract);
            this.gpboxPosition.Controls.Add(this.rdbtnExtend);
            this.gpboxPosition.Location = new System.Drawing.Point(39, 33);
            this.gpboxPosition.Name = "gpboxPosition";
            this.gpboxPosition.Size = new System.Drawing.Size(121, 83);
            this.gpboxPosition.TabIndex = 7;
            this.gpboxPosition.TabStop = false;
            this.gpboxPosition.Text = "Cylinder Position";
            // 
            // rdbtnRetract
            // 
            this.rdbtnRetract.AutoSize = true;
            this.rdbtnRetract.Checked = true;
            this.rdbtnRetract.Location = new System.Drawing.Point(30, 50);
            this.rdbtnRetract.Name = "rdbtnRetract";
            this.rdbtnRetract.Size = new System.Drawing.Size(60, 17);
            this.rdbtnRetract.TabIndex = 2;
            this.rdbtnRetract.TabStop = true;
            this.rdbtnRetract.Text = "Retract";
            this.rdbtnRetract.UseVisualStyleBackColor = true;
            // 
            // rdbtnExtend
            // 
            this.rdbtnExtend.AutoSize = true;
            this.rdbtnExtend.Location = new System.Drawing.Point(30, 27);
            this.rdbtnExtend.Name = "rdbtnExtend";
            this.rdbtnExtend.Size = new System.Drawing.Size(58, 17);
            this.rdbtnExtend.TabIndex = 1;
            this.rdbtnExtend.Text = "Extend";
            this.rdbtnExtend.UseVisualStyleBackColor = true;
            // 
            // gpboxSensors
            // 
            this.gpboxSensors.Controls.Add(this.statusIndicatorRetracted);
            this.gpboxSensors.Controls.Add(this.statusIndicatorExtendedOne);
            this.gpboxSensors.Controls.Add(this.statusIndicatorExtendedTwo);
            this.gpboxSensors.Location = new System.Drawing.Point(192, 33);
            this.gpboxSensors.Name = "gpboxSensors";
            this.gpboxSensors.Size = new System.Drawing.Size(121, 120);
            this.gpboxSensors.TabIndex = 8;
            this.gpboxSensors.TabStop = false;
            this.gpboxSensors.Text = "Sensors";
            // 
            // statusIndicatorRetracted
            // 
            this.statusIndicatorRetracted.Address = 0;
            this.statusIndicatorRetracted.AddressLabelText = "";
            this.statusIndicatorRetracted.AddressWidth = 0;
            this.statusIndicatorRetracted.ButtonLabelText = "Retracted";
            this.statusIndicatorRetracted.ColorBackground = false;
            this.statusIndicatorRetracted.ColorSelected = ZalraRex.StatusIndicator.Colors.Green;
            this.statusIndicatorRetracted.Dock = System.Windows.Forms.DockStyle.Top;
            this.statusIndicatorRetracted.IndicatorButtonPressed = false;
            this.statusIndicatorRetracted.IndicatorIsButton = false;
            this.statusIndicatorRetracted.LargeColors = false;
            this.statusIndicatorRetracted.Location = new System.Drawing.Point(3, 80);
            this.statusIndicatorRetracted.Name = "statusIndicatorRetracted";
            this.statusIndicatorRetracted.Size = new System.Drawing.Size(115, 32);
            this.statusIndicatorRetracted.TabIndex = 2;
            // 
            // statusIndicatorExtendedOne
            // 
            this.statusIndicatorExtendedOne.Address = 0;
            this.statusIndicatorExtendedOne.AddressLabelText = "";
            this.statusIndicatorExtendedOne.AddressWidth = 0;
            this.statusIndicatorExtendedOne.ButtonLabelText = "Extended 1";
            this.statusIndicatorExtendedOne.ColorBackground = false;
            this.statusIndicatorExtendedOne.ColorSelected = ZalraRex.StatusIndicator.Colors.Green;
            this.statusIndicatorExtendedOne.Dock = System.Windows.Forms.DockStyle.Top;
            this.statusIndicatorExtendedOne.IndicatorButtonPressed = false;
            this.statusIndicatorExtendedOne.IndicatorIsButton = false;
            this.statusIndicatorExtendedOne.LargeColors = false;
            this.statusIndicatorExtendedOne.Location = new System.Drawing.Point(3, 48);
            this.statusIndicatorExtendedOne.Name = "statusIndicatorExtendedOne";
            this.statusIndicatorExtendedOne.Size = new System.Drawing.Size(115, 32);
            this.statusIndicatorExtendedOne.TabIndex = 1;
            // 
            // statusIndicatorExtendedTwo
            // 
            this.statusIndicatorExtendedTwo.Address = 0;
            this.statusIndicatorExtendedTwo.AddressLabelText = "";
            this.statusIndicatorExtendedTwo.AddressWidth = 0;
            this.statusIndicatorExtendedTwo.ButtonLabelText = "Extended 2";
            this.statusIndicatorExtendedTwo.ColorBackground = false;
            this.statusIndicatorExtendedTwo.ColorSelected = ZalraRex.StatusIndicator.Colors.Green;
            this.statusIndicatorExtendedTwo.Dock = System.Windows.Forms.DockStyle.Top;
            this.statusIndicatorExtendedTwo.IndicatorButtonPressed = false;
            this.statusIndicatorExtendedTwo.IndicatorIsButton = false;
            this.statusIndicatorExtendedTwo.LargeColors = false;
            this.statusIndicatorExtendedTwo.Location = new System.Drawing.Point(3, 16);
            this.statusIndicatorExtendedTwo.Name = "statusIndicatorExtendedTwo";
            this.statusIndicatorExtendedTwo.Size = new System.Drawing.Size(115, 32);
            this.statusIndicatorExtendedTwo.TabIndex = 0;
            // 
            // btnGo
            // 
            this.btnGo.Location = new System.Drawing.Point(55, 154);
            this.btnGo.Name = "btnGo";
            this.btnGo.Size = new System.Drawing.Size(74, 31);
            this.btnGo.TabIndex = 6;
            this.btnGo.Text = "Go";
            this.btnGo.UseVisualStyleBackColor = true;
            this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
            // 
            // gpboxName
            // 
            this.gpboxName.Controls.Add(this.chkboxMotionCompleteEvent);
            this.gpboxName.Controls.Add(this.gpboxPosition);
            this.gpboxName.Controls.Add(this.gpboxSensors);
            this.gpboxName.Controls.Add(this.btnGo);
            this.gpboxName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gpboxName.Location = new System.Drawing.Point(0, 0);
            this.gpboxName.Name = "gpboxName";
            this.gpboxName.Size = new System.Drawing.Size(348, 198);
            this.gpboxName.TabIndex = 10;
            this.gpboxName.TabStop = false;
            this.gpboxName.Text = "Air Cylinder Double Extend Manual Control";
            // 
            // DoubleExtendAirCylinderManualControl
            // 
            this.Controls.Add(this.gpboxName);
            this.Name = "DoubleExtendAirCylinderManualControl";
            this.Size = new System.Drawing.Size(348, 198);
            this.gpboxPosition.ResumeLayout(false);
            this.gpboxPosition.PerformLayout();
            this.gpboxSensors.ResumeLayout(false);
            this.gpboxName.ResumeLayout(false);
            this.gpboxName.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
