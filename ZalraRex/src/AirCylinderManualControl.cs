/*
 * Lets an operator drive one air cylinder by hand and shows the cylinder's two end sensors. Init
 * binds the panel to a cylinder. It titles the group box, paints both indicators from the current
 * input states and subscribes to each input's change event. Go sends an extend or retract command
 * based on the radio buttons. It can also hook the cylinder's completion event for a one-shot
 * result dialog. Sensor and completion callbacks are marshalled onto the UI thread before any
 * control is touched.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MetroFramework.Forms;
using MetroFramework;

namespace ZalraRex
{
    /// <summary>
    /// Manual panel for one air cylinder. Init must be called before Go is pressed, since the click
    /// handler uses the cylinder passed in there.
    /// </summary>
    public class AirCylinderManualControl : UserControl
    {
        /// <summary>
        /// Assigned only by Init. The Go click handler and the event handlers dereference it, so it
        /// stays null until Init runs.
        /// </summary>
        private StateMachineAirCylinder _AirCylinder;

        private GroupBox gpboxPosition;
        private RadioButton rdbtnRetract;
        private RadioButton rdbtnExtend;
        private Button btnGo;
        private GroupBox gpboxSensors;
        private StatusIndicator statusIndicatorRetracted;
        private StatusIndicator statusIndicatorExtended;
        private GroupBox gpboxName;
        private CheckBox chkboxMotionCompleteEvent;

        public AirCylinderManualControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Each call adds another pair of handlers to the cylinder's inputs, so changes raised by
        /// an input after two calls reach this panel twice.
        /// </summary>
        public void Init(StateMachineAirCylinder AirCylinder)
        {
            gpboxName.Text = AirCylinder.Name + " Manual Control";
            _AirCylinder = AirCylinder;
            //register for new state info
            statusIndicatorRetracted.ColorSelected = (_AirCylinder.RetractedInput.State) ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Orange;
            statusIndicatorExtended.ColorSelected = (_AirCylinder.ExtendedInput.State) ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Orange;
            _AirCylinder.ExtendedInput.NewState += new UpdateIOPoint(ExtendedInput_NewState);
            _AirCylinder.RetractedInput.NewState += new UpdateIOPoint(RetractedInput_NewState);
        }

        void RetractedInput_NewState(int address, bool state)
        {
            try
            {
                // Sensor events can arrive off the UI thread, so the update is marshalled with
                // BeginInvoke. That call throws once the control's handle is gone, which the catch
                // below swallows.
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    statusIndicatorRetracted.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Orange;
                }));
            }
            catch (Exception) { } //form is closed do not update
        }

        /// <summary>
        /// Same marshalling and catch as the retracted handler, for the extended sensor. Neither
        /// handler uses the address argument.
        /// </summary>
        void ExtendedInput_NewState(int address, bool state)
        {
            try
            {
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    statusIndicatorExtended.ColorSelected = state ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Orange;
                }));
            }
            catch (Exception) { } //form is closed do not update
        }

        private void btnGo_Click(object sender, EventArgs e)
        {
            try
            {
                // Subscribe before starting the motion so that a completion raised quickly is not
                // missed.
                if (chkboxMotionCompleteEvent.Checked)
                {
                    _AirCylinder.StateMachineCompleteEvent += _AirCylinder_StateMachineCompleteEvent;
                }
                // The two radio buttons share one group box and Retract starts checked, so exactly
                // one is checked. Anything other than Extend therefore means retract.
                if (rdbtnExtend.Checked)
                {                    
                    _AirCylinder.ExtendCylinder();                    
                }
                else
                {
                    _AirCylinder.RetractCylinder();
                }
            }
            catch (Exception exc)
            {
                // The command threw, so drop the subscription and no completion dialog appears for
                // a motion that never started. Removing a handler that was never added has no
                // effect.
                _AirCylinder.StateMachineCompleteEvent -= _AirCylinder_StateMachineCompleteEvent;
                MetroMessageBox.Show(this, "Error: " + exc.Message, "Error");                    
            }
        }

        /// <summary>
        /// The dialog caption comes from e.IsError, giving "Error" when true and "Complete" when
        /// false. The message is "Air Cylinder " followed by e.Description.
        /// </summary>
        void _AirCylinder_StateMachineCompleteEvent(IEventArgs e)
        {
            // The handler unhooks itself on the UI thread, so each Go with the box checked shows
            // at most one dialog.
            try
            {
                this.BeginInvoke(new MethodInvoker(() => {
                    //unhook to previous changes
                    _AirCylinder.StateMachineCompleteEvent -= _AirCylinder_StateMachineCompleteEvent;
                    MetroMessageBox.Show(this, "Air Cylinder " + e.Description, e.IsError ? "Error" : "Complete");
                }));
            }
            catch (Exception)
            {
                // If BeginInvoke throws because the handle is gone, the handler is removed
                // directly on the raising thread so later completions no longer reach this panel.
                _AirCylinder.StateMachineCompleteEvent -= _AirCylinder_StateMachineCompleteEvent;
            }
        }

        #region Windows Generated Controls
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// InitializeComponent never assigns components, so it remains null and only base.Dispose
        /// runs. The child controls are disposed there through the Controls collection.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.gpboxPosition = new System.Windows.Forms.GroupBox();
            this.rdbtnRetract = new System.Windows.Forms.RadioButton();
            this.rdbtnExtend = new System.Windows.Forms.RadioButton();
            this.btnGo = new System.Windows.Forms.Button();
            this.gpboxSensors = new System.Windows.Forms.GroupBox();
            this.statusIndicatorRetracted = new ZalraRex.StatusIndicator();
            this.statusIndicatorExtended = new ZalraRex.StatusIndicator();
            this.gpboxName = new System.Windows.Forms.GroupBox();
            this.chkboxMotionCompleteEvent = new System.Windows.Forms.CheckBox();
            this.gpboxPosition.SuspendLayout();
            this.gpboxSensors.SuspendLayout();
            this.gpboxName.SuspendLayout();
            this.SuspendLayout();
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
            // btnGo
            // 
            this.btnGo.Location = new System.Drawing.Point(55, 140);
            this.btnGo.Name = "btnGo";
            this.btnGo.Size = new System.Drawing.Size(74, 31);
            this.btnGo.TabIndex = 6;
            this.btnGo.Text = "Go";
            this.btnGo.UseVisualStyleBackColor = true;
            this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
            // 
            // gpboxSensors
            // 
            this.gpboxSensors.Controls.Add(this.statusIndicatorRetracted);
            this.gpboxSensors.Controls.Add(this.statusIndicatorExtended);
            this.gpboxSensors.Location = new System.Drawing.Point(192, 33);
            this.gpboxSensors.Name = "gpboxSensors";
            this.gpboxSensors.Size = new System.Drawing.Size(121, 83);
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
            this.statusIndicatorRetracted.Location = new System.Drawing.Point(3, 48);
            this.statusIndicatorRetracted.Name = "statusIndicatorRetracted";
            this.statusIndicatorRetracted.Size = new System.Drawing.Size(115, 32);
            this.statusIndicatorRetracted.TabIndex = 1;
            // 
            // statusIndicatorExtended
            // 
            this.statusIndicatorExtended.Address = 0;
            this.statusIndicatorExtended.AddressLabelText = "";
            this.statusIndicatorExtended.AddressWidth = 0;
            this.statusIndicatorExtended.ButtonLabelText = "Extended";
            this.statusIndicatorExtended.ColorBackground = false;
            this.statusIndicatorExtended.ColorSelected = ZalraRex.StatusIndicator.Colors.Green;
            this.statusIndicatorExtended.Dock = System.Windows.Forms.DockStyle.Top;
            this.statusIndicatorExtended.IndicatorButtonPressed = false;
            this.statusIndicatorExtended.IndicatorIsButton = false;
            this.statusIndicatorExtended.LargeColors = false;
            this.statusIndicatorExtended.Location = new System.Drawing.Point(3, 16);
            this.statusIndicatorExtended.Name = "statusIndicatorExtended";
            this.statusIndicatorExtended.Size = new System.Drawing.Size(115, 32);
            this.statusIndicatorExtended.TabIndex = 0;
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
            this.gpboxName.TabIndex = 9;
            this.gpboxName.TabStop = false;
            this.gpboxName.Text = "Air Cylinder Manual Control";
            // 
            // chkboxMotionCompleteEvent
            // 
            this.chkboxMotionCompleteEvent.AutoSize = true;
            this.chkboxMotionCompleteEvent.Location = new System.Drawing.Point(160, 148);
            this.chkboxMotionCompleteEvent.Name = "chkboxMotionCompleteEvent";
            this.chkboxMotionCompleteEvent.Size = new System.Drawing.Size(168, 17);
            this.chkboxMotionCompleteEvent.TabIndex = 9;
            this.chkboxMotionCompleteEvent.Text = "Show Motion Complete Dialog";
            this.chkboxMotionCompleteEvent.UseVisualStyleBackColor = true;
            // 
            // AirCylinderManualControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gpboxName);
            this.Name = "AirCylinderManualControl";
            this.Size = new System.Drawing.Size(348, 198);
            this.gpboxPosition.ResumeLayout(false);
            this.gpboxPosition.PerformLayout();
            this.gpboxSensors.ResumeLayout(false);
            this.gpboxName.ResumeLayout(false);
            this.gpboxName.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        #endregion
    }
}
