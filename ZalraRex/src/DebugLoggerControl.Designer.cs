namespace ZalraRex
{
    partial class DebugLoggerControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlLoggingLevel = new MetroFramework.Controls.MetroPanel();
            this.panelLoggingLevel = new MetroFramework.Controls.MetroPanel();
            this.cbShowAllTraceInfo = new MetroFramework.Controls.MetroCheckBox();
            this.cbLogToFile = new MetroFramework.Controls.MetroCheckBox();
            this.rbVerbose = new MetroFramework.Controls.MetroRadioButton();
            this.rbError = new MetroFramework.Controls.MetroRadioButton();
            this.rbWarning = new MetroFramework.Controls.MetroRadioButton();
            this.rbInfo = new MetroFramework.Controls.MetroRadioButton();
            this.rbOff = new MetroFramework.Controls.MetroRadioButton();
            this.lblName = new MetroFramework.Controls.MetroLabel();
            this.label2 = new MetroFramework.Controls.MetroLabel();
            this.contextMenuStatusLog = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.clearToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.selectAlltoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.setLineCountToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.txtStatusLog = new MetroFramework.Controls.MetroTextBox();
            this.pnlLoggingLevel.SuspendLayout();
            this.panelLoggingLevel.SuspendLayout();
            this.contextMenuStatusLog.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlLoggingLevel
            // 
            this.pnlLoggingLevel.Controls.Add(this.panelLoggingLevel);
            this.pnlLoggingLevel.Controls.Add(this.lblName);
            this.pnlLoggingLevel.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlLoggingLevel.HorizontalScrollbarBarColor = true;
            this.pnlLoggingLevel.HorizontalScrollbarHighlightOnWheel = false;
            this.pnlLoggingLevel.HorizontalScrollbarSize = 10;
            this.pnlLoggingLevel.Location = new System.Drawing.Point(0, 0);
            this.pnlLoggingLevel.Name = "pnlLoggingLevel";
            this.pnlLoggingLevel.Size = new System.Drawing.Size(398, 91);
            this.pnlLoggingLevel.TabIndex = 0;
            this.pnlLoggingLevel.VerticalScrollbarBarColor = true;
            this.pnlLoggingLevel.VerticalScrollbarHighlightOnWheel = false;
            this.pnlLoggingLevel.VerticalScrollbarSize = 10;
            // 
            // panelLoggingLevel
            // 
            this.panelLoggingLevel.Controls.Add(this.cbShowAllTraceInfo);
            this.panelLoggingLevel.Controls.Add(this.cbLogToFile);
            this.panelLoggingLevel.Controls.Add(this.rbVerbose);
            this.panelLoggingLevel.Controls.Add(this.rbError);
            this.panelLoggingLevel.Controls.Add(this.rbWarning);
            this.panelLoggingLevel.Controls.Add(this.rbInfo);
            this.panelLoggingLevel.Controls.Add(this.rbOff);
            this.panelLoggingLevel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panelLoggingLevel.HorizontalScrollbarBarColor = true;
            this.panelLoggingLevel.HorizontalScrollbarHighlightOnWheel = false;
            this.panelLoggingLevel.HorizontalScrollbarSize = 0;
            this.panelLoggingLevel.Location = new System.Drawing.Point(0, 22);
            this.panelLoggingLevel.Name = "panelLoggingLevel";
            this.panelLoggingLevel.Size = new System.Drawing.Size(398, 69);
            this.panelLoggingLevel.TabIndex = 18;
            this.panelLoggingLevel.VerticalScrollbarBarColor = true;
            this.panelLoggingLevel.VerticalScrollbarHighlightOnWheel = false;
            this.panelLoggingLevel.VerticalScrollbarSize = 0;
            // 
            // cbShowAllTraceInfo
            // 
            this.cbShowAllTraceInfo.AutoSize = true;
            this.cbShowAllTraceInfo.Checked = true;
            this.cbShowAllTraceInfo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbShowAllTraceInfo.Location = new System.Drawing.Point(260, 37);
            this.cbShowAllTraceInfo.Name = "cbShowAllTraceInfo";
            this.cbShowAllTraceInfo.Size = new System.Drawing.Size(123, 15);
            this.cbShowAllTraceInfo.TabIndex = 13;
            this.cbShowAllTraceInfo.Text = "Show All Trace Info";
            this.cbShowAllTraceInfo.UseSelectable = true;
            // 
            // cbLogToFile
            // 
            this.cbLogToFile.AutoSize = true;
            this.cbLogToFile.Location = new System.Drawing.Point(180, 38);
            this.cbLogToFile.Name = "cbLogToFile";
            this.cbLogToFile.Size = new System.Drawing.Size(56, 15);
            this.cbLogToFile.TabIndex = 12;
            this.cbLogToFile.Text = "To File";
            this.cbLogToFile.UseSelectable = true;
            // 
            // rbVerbose
            // 
            this.rbVerbose.AutoSize = true;
            this.rbVerbose.Location = new System.Drawing.Point(180, 14);
            this.rbVerbose.Name = "rbVerbose";
            this.rbVerbose.Size = new System.Drawing.Size(64, 15);
            this.rbVerbose.TabIndex = 11;
            this.rbVerbose.Text = "Verbose";
            this.rbVerbose.UseSelectable = true;
            this.rbVerbose.CheckedChanged += new System.EventHandler(this.Logging_CheckedChanged);
            // 
            // rbError
            // 
            this.rbError.AutoSize = true;
            this.rbError.Checked = true;
            this.rbError.Location = new System.Drawing.Point(20, 37);
            this.rbError.Name = "rbError";
            this.rbError.Size = new System.Drawing.Size(48, 15);
            this.rbError.TabIndex = 10;
            this.rbError.TabStop = true;
            this.rbError.Text = "Error";
            this.rbError.UseSelectable = true;
            this.rbError.CheckedChanged += new System.EventHandler(this.Logging_CheckedChanged);
            // 
            // rbWarning
            // 
            this.rbWarning.AutoSize = true;
            this.rbWarning.Location = new System.Drawing.Point(100, 14);
            this.rbWarning.Name = "rbWarning";
            this.rbWarning.Size = new System.Drawing.Size(68, 15);
            this.rbWarning.TabIndex = 9;
            this.rbWarning.Text = "Warning";
            this.rbWarning.UseSelectable = true;
            this.rbWarning.CheckedChanged += new System.EventHandler(this.Logging_CheckedChanged);
            // 
            // rbInfo
            // 
            this.rbInfo.AutoSize = true;
            this.rbInfo.Location = new System.Drawing.Point(100, 37);
            this.rbInfo.Name = "rbInfo";
            this.rbInfo.Size = new System.Drawing.Size(44, 15);
            this.rbInfo.TabIndex = 8;
            this.rbInfo.Text = "Info";
            this.rbInfo.UseSelectable = true;
            this.rbInfo.CheckedChanged += new System.EventHandler(this.Logging_CheckedChanged);
            // 
            // rbOff
            // 
            this.rbOff.AutoSize = true;
            this.rbOff.Location = new System.Drawing.Point(20, 14);
            this.rbOff.Name = "rbOff";
            this.rbOff.Size = new System.Drawing.Size(40, 15);
            this.rbOff.TabIndex = 7;
            this.rbOff.Text = "Off";
            this.rbOff.UseSelectable = true;
            this.rbOff.CheckedChanged += new System.EventHandler(this.Logging_CheckedChanged);
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(3, 0);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(45, 19);
            this.lblName.TabIndex = 17;
            this.lblName.Text = "Name";
            this.lblName.Click += new System.EventHandler(this.lblName_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.ForeColor = System.Drawing.Color.Silver;
            this.label2.Location = new System.Drawing.Point(0, 91);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(74, 19);
            this.label2.TabIndex = 15;
            this.label2.Text = "Status Log";
            // 
            // contextMenuStatusLog
            // 
            this.contextMenuStatusLog.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.clearToolStripMenuItem,
            this.selectAlltoolStripMenuItem,
            this.copyToolStripMenuItem,
            this.cutToolStripMenuItem,
            this.setLineCountToolStripMenuItem});
            this.contextMenuStatusLog.Name = "contextMenuStatusLog";
            this.contextMenuStatusLog.Size = new System.Drawing.Size(152, 114);
            // 
            // clearToolStripMenuItem
            // 
            this.clearToolStripMenuItem.Name = "clearToolStripMenuItem";
            this.clearToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.clearToolStripMenuItem.Text = "Clear";
            this.clearToolStripMenuItem.Click += new System.EventHandler(this.clearToolStripMenuItem_Click);
            // 
            // selectAlltoolStripMenuItem
            // 
            this.selectAlltoolStripMenuItem.Name = "selectAlltoolStripMenuItem";
            this.selectAlltoolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.selectAlltoolStripMenuItem.Text = "Select All";
            this.selectAlltoolStripMenuItem.Click += new System.EventHandler(this.selectAlltoolStripMenuItem_Click);
            // 
            // copyToolStripMenuItem
            // 
            this.copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            this.copyToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.copyToolStripMenuItem.Text = "Copy";
            this.copyToolStripMenuItem.Click += new System.EventHandler(this.copyToolStripMenuItem_Click);
            // 
            // cutToolStripMenuItem
            // 
            this.cutToolStripMenuItem.Name = "cutToolStripMenuItem";
            this.cutToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.cutToolStripMenuItem.Text = "Cut";
            this.cutToolStripMenuItem.Click += new System.EventHandler(this.cutToolStripMenuItem_Click);
            // 
            // setLineCountToolStripMenuItem
            // 
            this.setLineCountToolStripMenuItem.Name = "setLineCountToolStripMenuItem";
            this.setLineCountToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.setLineCountToolStripMenuItem.Text = "Set Line Count";
            this.setLineCountToolStripMenuItem.Click += new System.EventHandler(this.setLineCountToolStripMenuItem_Click);
            // 
            // txtStatusLog
            // 
            this.txtStatusLog.CustomButton.Image = null;
            this.txtStatusLog.CustomButton.Location = new System.Drawing.Point(164, 1);
            this.txtStatusLog.CustomButton.Name = "";
            this.txtStatusLog.CustomButton.Size = new System.Drawing.Size(233, 233);
            this.txtStatusLog.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.txtStatusLog.CustomButton.TabIndex = 1;
            this.txtStatusLog.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.txtStatusLog.CustomButton.UseSelectable = true;
            this.txtStatusLog.CustomButton.Visible = false;
            this.txtStatusLog.ContextMenu = null; // Mono's own text box menu would win over the strip
            this.txtStatusLog.ContextMenuStrip = this.contextMenuStatusLog;
            this.txtStatusLog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtStatusLog.Lines = new string[0];
            this.txtStatusLog.Location = new System.Drawing.Point(0, 110);
            this.txtStatusLog.MaxLength = 32767;
            this.txtStatusLog.Multiline = true;
            this.txtStatusLog.Name = "txtStatusLog";
            this.txtStatusLog.PasswordChar = '\0';
            this.txtStatusLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtStatusLog.SelectedText = "";
            this.txtStatusLog.SelectionLength = 0;
            this.txtStatusLog.SelectionStart = 0;
            this.txtStatusLog.ShortcutsEnabled = true;
            this.txtStatusLog.Size = new System.Drawing.Size(398, 235);
            this.txtStatusLog.TabIndex = 16;
            this.txtStatusLog.UseSelectable = true;
            this.txtStatusLog.WaterMarkColor = System.Drawing.Color.FromArgb(109, 109, 109);
            this.txtStatusLog.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            // 
            // DebugLoggerControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtStatusLog);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.pnlLoggingLevel);
            this.Name = "DebugLoggerControl";
            this.Size = new System.Drawing.Size(398, 345);
            this.pnlLoggingLevel.ResumeLayout(false);
            this.pnlLoggingLevel.PerformLayout();
            this.panelLoggingLevel.ResumeLayout(false);
            this.panelLoggingLevel.PerformLayout();
            this.contextMenuStatusLog.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private MetroFramework.Controls.MetroPanel pnlLoggingLevel;
        private MetroFramework.Controls.MetroLabel label2;
        private MetroFramework.Controls.MetroLabel lblName;
        private System.Windows.Forms.ContextMenuStrip contextMenuStatusLog;
        private System.Windows.Forms.ToolStripMenuItem clearToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cutToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem setLineCountToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem selectAlltoolStripMenuItem;
        private MetroFramework.Controls.MetroPanel panelLoggingLevel;
        private MetroFramework.Controls.MetroCheckBox cbShowAllTraceInfo;
        private MetroFramework.Controls.MetroCheckBox cbLogToFile;
        private MetroFramework.Controls.MetroRadioButton rbVerbose;
        private MetroFramework.Controls.MetroRadioButton rbError;
        private MetroFramework.Controls.MetroRadioButton rbWarning;
        private MetroFramework.Controls.MetroRadioButton rbInfo;
        private MetroFramework.Controls.MetroRadioButton rbOff;
        private MetroFramework.Controls.MetroTextBox txtStatusLog;
    }
}
