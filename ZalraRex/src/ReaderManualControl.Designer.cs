namespace ZalraRex
{
    partial class ReaderManualControl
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
            this.metroPanel1 = new MetroFramework.Controls.MetroPanel();
            this.richTextBoxRFID = new MetroFramework.Controls.MetroTextBox();
            this.pnlStatus = new MetroFramework.Controls.MetroPanel();
            this.btnWriteBlnk = new MetroFramework.Controls.MetroButton();
            this.bigButtonNumericEditAddress = new BigButtonNumericEdit();
            this.lblAddress = new MetroFramework.Controls.MetroLabel();
            this.numericUpDownScanTime = new BigButtonNumericEdit();
            this.btnWriteTest = new MetroFramework.Controls.MetroButton();
            this.btnRFIDAutoScan = new MetroFramework.Controls.MetroButton();
            this.label1 = new MetroFramework.Controls.MetroLabel();
            this.btnRFIDStopScan = new MetroFramework.Controls.MetroButton();
            this.label2 = new MetroFramework.Controls.MetroLabel();
            this.metroPanel1.SuspendLayout();
            this.pnlStatus.SuspendLayout();
            this.SuspendLayout();
            // 
            // metroPanel1
            // 
            this.metroPanel1.Controls.Add(this.richTextBoxRFID);
            this.metroPanel1.Controls.Add(this.pnlStatus);
            this.metroPanel1.Controls.Add(this.label2);
            this.metroPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.metroPanel1.HorizontalScrollbarBarColor = true;
            this.metroPanel1.HorizontalScrollbarHighlightOnWheel = false;
            this.metroPanel1.HorizontalScrollbarSize = 10;
            this.metroPanel1.Location = new System.Drawing.Point(0, 0);
            this.metroPanel1.Name = "metroPanel1";
            this.metroPanel1.Size = new System.Drawing.Size(374, 318);
            this.metroPanel1.TabIndex = 0;
            this.metroPanel1.VerticalScrollbarBarColor = true;
            this.metroPanel1.VerticalScrollbarHighlightOnWheel = false;
            this.metroPanel1.VerticalScrollbarSize = 10;
            // 
            // richTextBoxRFID
            // 
            this.richTextBoxRFID.CustomButton.Image = null;
            this.richTextBoxRFID.CustomButton.Location = new System.Drawing.Point(180, 2);
            this.richTextBoxRFID.CustomButton.Name = "";
            this.richTextBoxRFID.CustomButton.Size = new System.Drawing.Size(191, 191);
            this.richTextBoxRFID.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.richTextBoxRFID.CustomButton.TabIndex = 1;
            this.richTextBoxRFID.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.richTextBoxRFID.CustomButton.UseSelectable = true;
            this.richTextBoxRFID.CustomButton.Visible = false;
            this.richTextBoxRFID.Dock = System.Windows.Forms.DockStyle.Fill;
            this.richTextBoxRFID.FontSize = MetroFramework.MetroTextBoxSize.Medium;
            this.richTextBoxRFID.Lines = new string[0];
            this.richTextBoxRFID.Location = new System.Drawing.Point(0, 122);
            this.richTextBoxRFID.MaxLength = 32767;
            this.richTextBoxRFID.Multiline = true;
            this.richTextBoxRFID.Name = "richTextBoxRFID";
            this.richTextBoxRFID.PasswordChar = '\0';
            this.richTextBoxRFID.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.richTextBoxRFID.SelectedText = "";
            this.richTextBoxRFID.SelectionLength = 0;
            this.richTextBoxRFID.SelectionStart = 0;
            this.richTextBoxRFID.ShortcutsEnabled = true;
            this.richTextBoxRFID.Size = new System.Drawing.Size(374, 196);
            this.richTextBoxRFID.TabIndex = 16;
            this.richTextBoxRFID.UseSelectable = true;
            this.richTextBoxRFID.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.richTextBoxRFID.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            // 
            // pnlStatus
            // 
            this.pnlStatus.Controls.Add(this.btnWriteBlnk);
            this.pnlStatus.Controls.Add(this.bigButtonNumericEditAddress);
            this.pnlStatus.Controls.Add(this.lblAddress);
            this.pnlStatus.Controls.Add(this.numericUpDownScanTime);
            this.pnlStatus.Controls.Add(this.btnWriteTest);
            this.pnlStatus.Controls.Add(this.btnRFIDAutoScan);
            this.pnlStatus.Controls.Add(this.label1);
            this.pnlStatus.Controls.Add(this.btnRFIDStopScan);
            this.pnlStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlStatus.HorizontalScrollbarBarColor = true;
            this.pnlStatus.HorizontalScrollbarHighlightOnWheel = false;
            this.pnlStatus.HorizontalScrollbarSize = 10;
            this.pnlStatus.Location = new System.Drawing.Point(0, 19);
            this.pnlStatus.Name = "pnlStatus";
            this.pnlStatus.Size = new System.Drawing.Size(374, 103);
            this.pnlStatus.TabIndex = 14;
            this.pnlStatus.VerticalScrollbarBarColor = true;
            this.pnlStatus.VerticalScrollbarHighlightOnWheel = false;
            this.pnlStatus.VerticalScrollbarSize = 10;
            // 
            // btnWriteBlnk
            // 
            this.btnWriteBlnk.Location = new System.Drawing.Point(292, 50);
            this.btnWriteBlnk.Name = "btnWriteBlnk";
            this.btnWriteBlnk.Size = new System.Drawing.Size(69, 39);
            this.btnWriteBlnk.TabIndex = 13;
            this.btnWriteBlnk.Text = "Write Blank";
            this.btnWriteBlnk.UseSelectable = true;
            this.btnWriteBlnk.Visible = false;
            this.btnWriteBlnk.Click += new System.EventHandler(this.btnWriteBlnk_Click);
            // 
            // bigButtonNumericEditAddress
            // 
            this.bigButtonNumericEditAddress.Location = new System.Drawing.Point(3, 69);
            this.bigButtonNumericEditAddress.Name = "bigButtonNumericEditAddress";
            this.bigButtonNumericEditAddress.Size = new System.Drawing.Size(192, 31);
            this.bigButtonNumericEditAddress.TabIndex = 12;
            this.bigButtonNumericEditAddress.UseSelectable = true;
            this.bigButtonNumericEditAddress.Visible = false;
            // 
            // lblAddress
            // 
            this.lblAddress.AutoSize = true;
            this.lblAddress.Location = new System.Drawing.Point(73, 54);
            this.lblAddress.Name = "lblAddress";
            this.lblAddress.Size = new System.Drawing.Size(58, 19);
            this.lblAddress.TabIndex = 11;
            this.lblAddress.Text = "Address";
            this.lblAddress.Visible = false;
            // 
            // numericUpDownScanTime
            // 
            this.numericUpDownScanTime.Location = new System.Drawing.Point(3, 20);
            this.numericUpDownScanTime.Name = "numericUpDownScanTime";
            this.numericUpDownScanTime.Size = new System.Drawing.Size(192, 31);
            this.numericUpDownScanTime.TabIndex = 10;
            this.numericUpDownScanTime.UseSelectable = true;
            // 
            // btnWriteTest
            // 
            this.btnWriteTest.Location = new System.Drawing.Point(292, 5);
            this.btnWriteTest.Name = "btnWriteTest";
            this.btnWriteTest.Size = new System.Drawing.Size(69, 39);
            this.btnWriteTest.TabIndex = 9;
            this.btnWriteTest.Text = "Test Write";
            this.btnWriteTest.UseSelectable = true;
            this.btnWriteTest.Visible = false;
            this.btnWriteTest.Click += new System.EventHandler(this.btnWriteTest_Click);
            // 
            // btnRFIDAutoScan
            // 
            this.btnRFIDAutoScan.Location = new System.Drawing.Point(210, 4);
            this.btnRFIDAutoScan.Name = "btnRFIDAutoScan";
            this.btnRFIDAutoScan.Size = new System.Drawing.Size(76, 40);
            this.btnRFIDAutoScan.TabIndex = 4;
            this.btnRFIDAutoScan.Text = "Scan";
            this.btnRFIDAutoScan.UseSelectable = true;
            this.btnRFIDAutoScan.Click += new System.EventHandler(this.btnRFIDAutoScan_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(39, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(131, 19);
            this.label1.TabIndex = 7;
            this.label1.Text = "Scan Time (seconds)";
            // 
            // btnRFIDStopScan
            // 
            this.btnRFIDStopScan.Location = new System.Drawing.Point(210, 50);
            this.btnRFIDStopScan.Name = "btnRFIDStopScan";
            this.btnRFIDStopScan.Size = new System.Drawing.Size(76, 40);
            this.btnRFIDStopScan.TabIndex = 5;
            this.btnRFIDStopScan.Text = "Stop Scan";
            this.btnRFIDStopScan.UseSelectable = true;
            this.btnRFIDStopScan.Click += new System.EventHandler(this.btnRFIDStopScan_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 19);
            this.label2.TabIndex = 15;
            this.label2.Text = "Read Data";
            // 
            // ReaderManualControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.metroPanel1);
            this.Name = "ReaderManualControl";
            this.Size = new System.Drawing.Size(374, 318);
            this.metroPanel1.ResumeLayout(false);
            this.metroPanel1.PerformLayout();
            this.pnlStatus.ResumeLayout(false);
            this.pnlStatus.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        private MetroFramework.Controls.MetroPanel metroPanel1;
        private MetroFramework.Controls.MetroTextBox richTextBoxRFID;
        private MetroFramework.Controls.MetroPanel pnlStatus;
        private MetroFramework.Controls.MetroButton btnWriteBlnk;
        private BigButtonNumericEdit bigButtonNumericEditAddress;
        private MetroFramework.Controls.MetroLabel lblAddress;
        private BigButtonNumericEdit numericUpDownScanTime;
        private MetroFramework.Controls.MetroButton btnWriteTest;
        private MetroFramework.Controls.MetroButton btnRFIDAutoScan;
        private MetroFramework.Controls.MetroLabel label1;
        private MetroFramework.Controls.MetroButton btnRFIDStopScan;
        private MetroFramework.Controls.MetroLabel label2;
    }
}
