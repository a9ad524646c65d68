using MetroFramework;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class ManualControlAnalogOutput : UserControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
            this.gpBoxAnalogReadback = new System.Windows.Forms.GroupBox();
            this.groupBoxAnalogOutputManualControl = new System.Windows.Forms.GroupBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.groupBoxVoltageOut = new System.Windows.Forms.GroupBox();
            this.chkbxOnOff = new System.Windows.Forms.CheckBox();
            this.numericUpDownVoltage = new System.Windows.Forms.NumericUpDown();
            this.label3 = new System.Windows.Forms.Label();
            this.lblOutputUnits = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.txtOutputVoltageFromController = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.gpBoxAnalogReadback.SuspendLayout();
            this.groupBoxAnalogOutputManualControl.SuspendLayout();
            this.groupBoxVoltageOut.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownVoltage)).BeginInit();
            this.SuspendLayout();
            // 
            // gpBoxAnalogReadback
            // 
            this.gpBoxAnalogReadback.Controls.Add(this.label2);
            this.gpBoxAnalogReadback.Controls.Add(this.txtOutputVoltageFromController);
            this.gpBoxAnalogReadback.Controls.Add(this.label1);
            this.gpBoxAnalogReadback.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gpBoxAnalogReadback.Location = new System.Drawing.Point(172, 34);
            this.gpBoxAnalogReadback.Name = "gpBoxAnalogReadback";
            this.gpBoxAnalogReadback.Size = new System.Drawing.Size(196, 144);
            this.gpBoxAnalogReadback.TabIndex = 63;
            this.gpBoxAnalogReadback.TabStop = false;
            this.gpBoxAnalogReadback.Text = "Analog Readback";
            // 
            // groupBoxAnalogOutputManualControl
            // 
            this.groupBoxAnalogOutputManualControl.Controls.Add(this.gpBoxAnalogReadback);
            this.groupBoxAnalogOutputManualControl.Controls.Add(this.panel2);
            this.groupBoxAnalogOutputManualControl.Controls.Add(this.groupBoxVoltageOut);
            this.groupBoxAnalogOutputManualControl.Controls.Add(this.panel1);
            this.groupBoxAnalogOutputManualControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBoxAnalogOutputManualControl.Location = new System.Drawing.Point(0, 0);
            this.groupBoxAnalogOutputManualControl.Name = "groupBoxAnalogOutputManualControl";
            this.groupBoxAnalogOutputManualControl.Size = new System.Drawing.Size(371, 181);
            this.groupBoxAnalogOutputManualControl.TabIndex = 64;
            this.groupBoxAnalogOutputManualControl.TabStop = false;
            this.groupBoxAnalogOutputManualControl.Text = "Manual Control";
            // 
            // panel2
            // 
            this.panel2.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel2.Location = new System.Drawing.Point(162, 34);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(10, 144);
            this.panel2.TabIndex = 64;
            // 
            // groupBoxVoltageOut
            // 
            this.groupBoxVoltageOut.Controls.Add(this.chkbxOnOff);
            this.groupBoxVoltageOut.Controls.Add(this.numericUpDownVoltage);
            this.groupBoxVoltageOut.Controls.Add(this.label3);
            this.groupBoxVoltageOut.Controls.Add(this.lblOutputUnits);
            this.groupBoxVoltageOut.Dock = System.Windows.Forms.DockStyle.Left;
            this.groupBoxVoltageOut.Location = new System.Drawing.Point(3, 34);
            this.groupBoxVoltageOut.Name = "groupBoxVoltageOut";
            this.groupBoxVoltageOut.Size = new System.Drawing.Size(159, 144);
            this.groupBoxVoltageOut.TabIndex = 63;
            this.groupBoxVoltageOut.TabStop = false;
            this.groupBoxVoltageOut.Text = "Voltage Control";
            // 
            // chkbxOnOff
            // 
            this.chkbxOnOff.Appearance = System.Windows.Forms.Appearance.Button;
            this.chkbxOnOff.Location = new System.Drawing.Point(10, 84);
            this.chkbxOnOff.Name = "chkbxOnOff";
            this.chkbxOnOff.Size = new System.Drawing.Size(71, 42);
            this.chkbxOnOff.TabIndex = 63;
            this.chkbxOnOff.Text = "OFF";
            this.chkbxOnOff.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkbxOnOff.UseVisualStyleBackColor = true;
            // 
            // numericUpDownVoltage
            // 
            this.numericUpDownVoltage.DecimalPlaces = 3;
            this.numericUpDownVoltage.Location = new System.Drawing.Point(6, 45);
            this.numericUpDownVoltage.Maximum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.numericUpDownVoltage.Name = "numericUpDownVoltage";
            this.numericUpDownVoltage.Size = new System.Drawing.Size(108, 20);
            this.numericUpDownVoltage.TabIndex = 60;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(3, 28);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(78, 13);
            this.label3.TabIndex = 59;
            this.label3.Text = "Output Voltage";
            // 
            // lblOutputUnits
            // 
            this.lblOutputUnits.AutoSize = true;
            this.lblOutputUnits.Location = new System.Drawing.Point(117, 47);
            this.lblOutputUnits.Name = "lblOutputUnits";
            this.lblOutputUnits.Size = new System.Drawing.Size(30, 13);
            this.lblOutputUnits.TabIndex = 61;
            this.lblOutputUnits.Text = "Volts";
            // 
            // panel1
            // 
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(3, 16);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(365, 18);
            this.panel1.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 28);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(151, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Output Voltage From Controller";
            // 
            // txtOutputVoltageFromController
            // 
            this.txtOutputVoltageFromController.Enabled = false;
            this.txtOutputVoltageFromController.Location = new System.Drawing.Point(9, 45);
            this.txtOutputVoltageFromController.Name = "txtOutputVoltageFromController";
            this.txtOutputVoltageFromController.Size = new System.Drawing.Size(100, 20);
            this.txtOutputVoltageFromController.TabIndex = 1;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(115, 48);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(30, 13);
            this.label2.TabIndex = 64;
            this.label2.Text = "Volts";
            // 
            // ManualControlAnalogOutput
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBoxAnalogOutputManualControl);
            this.Name = "ManualControlAnalogOutput";
            this.Size = new System.Drawing.Size(371, 181);
            this.gpBoxAnalogReadback.ResumeLayout(false);
            this.gpBoxAnalogReadback.PerformLayout();
            this.groupBoxAnalogOutputManualControl.ResumeLayout(false);
            this.groupBoxVoltageOut.ResumeLayout(false);
            this.groupBoxVoltageOut.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownVoltage)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
