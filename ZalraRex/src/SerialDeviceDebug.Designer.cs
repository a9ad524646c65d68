using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Windows.Forms;
using MetroFramework.Controls;

namespace ZalraRex
{
    public partial class SerialDeviceDebug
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
            this.panel1 = new MetroFramework.Controls.MetroPanel();
            this.chkbxShowTerminalTraffic = new MetroFramework.Controls.MetroCheckBox();
            this.label1 = new MetroFramework.Controls.MetroLabel();
            this.txtParams = new MetroFramework.Controls.MetroTextBox();
            this.btnRunProgram = new MetroFramework.Controls.MetroButton();
            this.cmbCommands = new MetroFramework.Controls.MetroComboBox();
            this.lblMotorName = new MetroFramework.Controls.MetroLabel();
            this.lblComPort = new MetroFramework.Controls.MetroLabel();
            this.label3 = new MetroFramework.Controls.MetroLabel();
            this.lblTerminalName = new MetroFramework.Controls.MetroLabel();
            this.txtDeviceTerminal = new MetroFramework.Controls.MetroTextBox();
            this.debugLoggerControlSerialDevice = new ZalraRex.DebugLoggerControl();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.chkbxShowTerminalTraffic);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.txtParams);
            this.panel1.Controls.Add(this.btnRunProgram);
            this.panel1.Controls.Add(this.cmbCommands);
            this.panel1.Controls.Add(this.lblMotorName);
            this.panel1.Controls.Add(this.lblComPort);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.HorizontalScrollbarBarColor = true;
            this.panel1.HorizontalScrollbarHighlightOnWheel = false;
            this.panel1.HorizontalScrollbarSize = 10;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(413, 146);
            this.panel1.TabIndex = 29;
            this.panel1.VerticalScrollbarBarColor = true;
            this.panel1.VerticalScrollbarHighlightOnWheel = false;
            this.panel1.VerticalScrollbarSize = 10;
            // 
            // chkbxShowTerminalTraffic
            // 
            this.chkbxShowTerminalTraffic.AutoSize = true;
            this.chkbxShowTerminalTraffic.Location = new System.Drawing.Point(9, 123);
            this.chkbxShowTerminalTraffic.Name = "chkbxShowTerminalTraffic";
            this.chkbxShowTerminalTraffic.Size = new System.Drawing.Size(135, 15);
            this.chkbxShowTerminalTraffic.TabIndex = 35;
            this.chkbxShowTerminalTraffic.Text = "Show Terminal Traffic";
            this.chkbxShowTerminalTraffic.UseSelectable = true;
            this.chkbxShowTerminalTraffic.CheckedChanged += new System.EventHandler(this.chkbxShowTerminalTraffic_CheckedChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 68);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(54, 19);
            this.label1.TabIndex = 34;
            this.label1.Text = "Params";
            // 
            // txtParams
            // 
            // 
            // txtParams.CustomButton
            // 
            this.txtParams.CustomButton.Image = null;
            this.txtParams.CustomButton.Location = new System.Drawing.Point(234, 2);
            this.txtParams.CustomButton.Name = "";
            this.txtParams.CustomButton.Size = new System.Drawing.Size(15, 15);
            this.txtParams.CustomButton.Style = MetroFramework.MetroColorStyle.Silver;
            this.txtParams.CustomButton.TabIndex = 1;
            this.txtParams.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.txtParams.CustomButton.UseSelectable = true;
            this.txtParams.CustomButton.Visible = false;
            this.txtParams.Lines = new string[0];
            this.txtParams.Location = new System.Drawing.Point(83, 64);
            this.txtParams.MaxLength = 32767;
            this.txtParams.Name = "txtParams";
            this.txtParams.PasswordChar = '\0';
            this.txtParams.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.txtParams.SelectedText = "";
            this.txtParams.SelectionLength = 0;
            this.txtParams.SelectionStart = 0;
            this.txtParams.ShortcutsEnabled = true;
            this.txtParams.Size = new System.Drawing.Size(252, 20);
            this.txtParams.TabIndex = 33;
            this.txtParams.UseSelectable = true;
            this.txtParams.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.txtParams.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            // 
            // btnRunProgram
            // 
            this.btnRunProgram.Location = new System.Drawing.Point(248, 96);
            this.btnRunProgram.Name = "btnRunProgram";
            this.btnRunProgram.Size = new System.Drawing.Size(87, 27);
            this.btnRunProgram.TabIndex = 32;
            this.btnRunProgram.Text = "Run";
            this.btnRunProgram.UseSelectable = true;
            this.btnRunProgram.Click += new System.EventHandler(this.btnRunProgram_Click);
            // 
            // cmbCommands
            // 
            this.cmbCommands.FormattingEnabled = true;
            this.cmbCommands.ItemHeight = 23;
            this.cmbCommands.Location = new System.Drawing.Point(83, 25);
            this.cmbCommands.Name = "cmbCommands";
            this.cmbCommands.Size = new System.Drawing.Size(252, 29);
            this.cmbCommands.TabIndex = 31;
            this.cmbCommands.UseSelectable = true;
            // 
            // lblMotorName
            // 
            this.lblMotorName.AutoSize = true;
            this.lblMotorName.Location = new System.Drawing.Point(6, 28);
            this.lblMotorName.Name = "lblMotorName";
            this.lblMotorName.Size = new System.Drawing.Size(79, 19);
            this.lblMotorName.TabIndex = 30;
            this.lblMotorName.Text = "Commands";
            // 
            // lblComPort
            // 
            this.lblComPort.AutoSize = true;
            this.lblComPort.Location = new System.Drawing.Point(83, 3);
            this.lblComPort.Name = "lblComPort";
            this.lblComPort.Size = new System.Drawing.Size(67, 19);
            this.lblComPort.TabIndex = 29;
            this.lblComPort.Text = "Com Port";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(6, 3);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(82, 19);
            this.label3.TabIndex = 28;
            this.label3.Text = "Connection:";
            // 
            // lblTerminalName
            // 
            this.lblTerminalName.AutoSize = true;
            this.lblTerminalName.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblTerminalName.Location = new System.Drawing.Point(0, 359);
            this.lblTerminalName.Name = "lblTerminalName";
            this.lblTerminalName.Size = new System.Drawing.Size(60, 19);
            this.lblTerminalName.TabIndex = 31;
            this.lblTerminalName.Text = "Terminal";
            // 
            // txtDeviceTerminal
            // 
            // 
            // txtDeviceTerminal.CustomButton
            // 
            this.txtDeviceTerminal.CustomButton.Image = null;
            this.txtDeviceTerminal.CustomButton.Location = new System.Drawing.Point(317, 1);
            this.txtDeviceTerminal.CustomButton.Name = "";
            this.txtDeviceTerminal.CustomButton.Size = new System.Drawing.Size(95, 95);
            this.txtDeviceTerminal.CustomButton.Style = MetroFramework.MetroColorStyle.Silver;
            this.txtDeviceTerminal.CustomButton.TabIndex = 1;
            this.txtDeviceTerminal.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.txtDeviceTerminal.CustomButton.UseSelectable = true;
            this.txtDeviceTerminal.CustomButton.Visible = false;
            this.txtDeviceTerminal.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDeviceTerminal.Lines = new string[0];
            this.txtDeviceTerminal.Location = new System.Drawing.Point(0, 378);
            this.txtDeviceTerminal.MaxLength = 32767;
            this.txtDeviceTerminal.Multiline = true;
            this.txtDeviceTerminal.Name = "txtDeviceTerminal";
            this.txtDeviceTerminal.PasswordChar = '\0';
            this.txtDeviceTerminal.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.txtDeviceTerminal.SelectedText = "";
            this.txtDeviceTerminal.SelectionLength = 0;
            this.txtDeviceTerminal.SelectionStart = 0;
            this.txtDeviceTerminal.ShortcutsEnabled = true;
            this.txtDeviceTerminal.Size = new System.Drawing.Size(413, 97);
            this.txtDeviceTerminal.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtTerminal_KeyDown);
            this.txtDeviceTerminal.TabIndex = 32;
            this.txtDeviceTerminal.UseSelectable = true;
            this.txtDeviceTerminal.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.txtDeviceTerminal.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            // 
            // debugLoggerControlSerialDevice
            // 
            this.debugLoggerControlSerialDevice.Dock = System.Windows.Forms.DockStyle.Top;
            this.debugLoggerControlSerialDevice.Location = new System.Drawing.Point(0, 146);
            this.debugLoggerControlSerialDevice.LogToFileAndScreen = false;
            this.debugLoggerControlSerialDevice.Name = "debugLoggerControlSerialDevice";
            this.debugLoggerControlSerialDevice.NumberOfLinesInLog = 1000;
            this.debugLoggerControlSerialDevice.ShowAllTraceInfo = true;
            this.debugLoggerControlSerialDevice.ShowLoggingLevelSelection = true;
            this.debugLoggerControlSerialDevice.Size = new System.Drawing.Size(413, 213);
            this.debugLoggerControlSerialDevice.TabIndex = 28;
            // 
            // SerialDeviceDebug
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtDeviceTerminal);
            this.Controls.Add(this.lblTerminalName);
            this.Controls.Add(this.debugLoggerControlSerialDevice);
            this.Controls.Add(this.panel1);
            this.Name = "SerialDeviceDebug";
            this.Size = new System.Drawing.Size(413, 475);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
        private DebugLoggerControl debugLoggerControlSerialDevice;
        private MetroPanel panel1;
        private MetroLabel label1;
        private MetroTextBox txtParams;
        private MetroButton btnRunProgram;
        private MetroComboBox cmbCommands;
        private MetroLabel lblMotorName;
        private MetroLabel lblComPort;
        private MetroLabel label3;
        private MetroLabel lblTerminalName;
        private MetroTextBox txtDeviceTerminal;
        private MetroCheckBox chkbxShowTerminalTraffic;
    }
}
