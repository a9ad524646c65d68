/*
 * Binds a manual-control panel to one analog output. Init copies the output's name and voltage
 * limits into the panel, shows its current voltage and attaches the handlers. The ON/OFF toggle
 * and the voltage spinner both write CurrentVoltage, and the output's UpdateAnalogValue event
 * refreshes the readback box on the UI thread. Init must run before any handler fires, since the
 * handlers are attached there and use _analogOutput without a null check.
 */
using MetroFramework;
using System;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class ManualControlAnalogOutput : UserControl
    {
        /// <summary>
        /// Always two decimals and at least one integer digit, e.g. 0.5 shows as "0.50" and 3.14159
        /// as "3.14".
        /// </summary>
        private const string ANALOG_FORMAT = "{0:##0.00}";

        private IAnalogOutput _analogOutput;
        private GroupBox gpBoxAnalogReadback;
        private GroupBox groupBoxAnalogOutputManualControl;
        private GroupBox groupBoxVoltageOut;
        private CheckBox chkbxOnOff;
        private NumericUpDown numericUpDownVoltage;
        private Label label3;
        private Label lblOutputUnits;
        private Panel panel1;
        private Panel panel2;
        private Label label2;
        private TextBox txtOutputVoltageFromController;
        private Label label1;

        public ManualControlAnalogOutput()
        {
            InitializeComponent();
        }

        public void Init(IAnalogOutput AnalogOutput)
        {
            _analogOutput = AnalogOutput;
            groupBoxVoltageOut.Text = _analogOutput.Name + " Manual Control";
            numericUpDownVoltage.Minimum = (decimal)_analogOutput.MinVoltage;
            numericUpDownVoltage.Maximum = (decimal)_analogOutput.MaxVoltage;
            txtOutputVoltageFromController.Text = string.Format(ANALOG_FORMAT, _analogOutput.CurrentVoltage);
            // Handlers are attached only after the range is set, so any clamping of the spinner
            // value above does not write a voltage to the output.
            chkbxOnOff.CheckedChanged += chkbxOnOff_CheckedChanged;
            numericUpDownVoltage.ValueChanged += numericUpDownVoltage_ValueChanged;
            _analogOutput.UpdateAnalogValue += _analogOutput_UpdateAnalogValue;
        }

        private void _analogOutput_UpdateAnalogValue(IAnalog AnalogOutput)
        {
            // The update event may be raised off the UI thread; BeginInvoke re-runs this method on
            // the UI thread without blocking the caller.
            if (InvokeRequired)
            {
                BeginInvoke((MethodInvoker)delegate { _analogOutput_UpdateAnalogValue(AnalogOutput); });
            }
            else
            {
                txtOutputVoltageFromController.Text = string.Format(ANALOG_FORMAT, AnalogOutput.CurrentVoltage);
            }
        }

        private void chkbxOnOff_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                chkbxOnOff.Text = chkbxOnOff.Checked ? "ON" : "OFF";
                if (chkbxOnOff.Checked)
                {
                    _analogOutput.CurrentVoltage = (double)numericUpDownVoltage.Value;
                }
                else
                {
                    // The spinner value is left as it is, so turning the toggle back on restores
                    // it.
                    _analogOutput.CurrentVoltage = _analogOutput.OffVoltage;
                }
            }
            catch (System.Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void numericUpDownVoltage_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                // While OFF, spinner changes stay in the control and are applied on the next
                // switch to ON.
                if (chkbxOnOff.Checked)
                {
                    _analogOutput.CurrentVoltage = (double)numericUpDownVoltage.Value;
                }
            }
            catch (System.Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
