namespace AlbeRia.Forms
{
    partial class HardwareStatus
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
            this.components = new System.ComponentModel.Container();
            this.pnlHardwareStatus = new MetroFramework.Controls.MetroPanel();
            this.lblInternetStatus = new FlashingMetroLabel(FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblGPSStatus = new FlashingMetroLabel(FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblCoreStatus = new FlashingMetroLabel(FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblReaderStatus = new FlashingMetroLabel(FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblReaderState = new FlashingMetroLabel(FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblHardwareStatus = new MetroFramework.Controls.MetroLabel();
            this.tmrFlash = new System.Windows.Forms.Timer(this.components);
            this.pnlHardwareStatus.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlHardwareStatus
            // 
            this.pnlHardwareStatus.Controls.Add(this.lblInternetStatus);
            this.pnlHardwareStatus.Controls.Add(this.lblGPSStatus);
            this.pnlHardwareStatus.Controls.Add(this.lblCoreStatus);
            this.pnlHardwareStatus.Controls.Add(this.lblReaderStatus);
            this.pnlHardwareStatus.Controls.Add(this.lblReaderState);
            this.pnlHardwareStatus.Controls.Add(this.lblHardwareStatus);
            this.pnlHardwareStatus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlHardwareStatus.HorizontalScrollbarBarColor = true;
            this.pnlHardwareStatus.HorizontalScrollbarHighlightOnWheel = false;
            this.pnlHardwareStatus.HorizontalScrollbarSize = 10;
            this.pnlHardwareStatus.Location = new System.Drawing.Point(0, 0);
            this.pnlHardwareStatus.Name = "pnlHardwareStatus";
            this.pnlHardwareStatus.Size = new System.Drawing.Size(380, 309);
            this.pnlHardwareStatus.TabIndex = 9;
            this.pnlHardwareStatus.VerticalScrollbarBarColor = true;
            this.pnlHardwareStatus.VerticalScrollbarHighlightOnWheel = false;
            this.pnlHardwareStatus.VerticalScrollbarSize = 10;
            // 
            // lblInternetStatus
            // 
            this.lblInternetStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.BottomLeft;
            this.lblInternetStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblInternetStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblInternetStatus.Location = new System.Drawing.Point(0, 236);
            this.lblInternetStatus.Name = "lblInternetStatus";
            this.lblInternetStatus.Size = new System.Drawing.Size(380, 51);
            this.lblInternetStatus.TabIndex = 28;
            this.lblInternetStatus.Text = "Internet Status";
            this.lblInternetStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblInternetStatus.UseCustomBackColor = true;
            this.lblInternetStatus.UseCustomForeColor = true;
            // 
            // lblGPSStatus
            // 
            this.lblGPSStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.BottomLeft;
            this.lblGPSStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblGPSStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblGPSStatus.Location = new System.Drawing.Point(0, 185);
            this.lblGPSStatus.Name = "lblGPSStatus";
            this.lblGPSStatus.Size = new System.Drawing.Size(380, 51);
            this.lblGPSStatus.TabIndex = 23;
            this.lblGPSStatus.Text = "GPS Status";
            this.lblGPSStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblGPSStatus.UseCustomBackColor = true;
            this.lblGPSStatus.UseCustomForeColor = true;
            // 
            // lblCoreStatus
            // 
            this.lblCoreStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.BottomLeft;
            this.lblCoreStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblCoreStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblCoreStatus.Location = new System.Drawing.Point(0, 134);
            this.lblCoreStatus.Name = "lblCoreStatus";
            this.lblCoreStatus.Size = new System.Drawing.Size(380, 51);
            this.lblCoreStatus.TabIndex = 27;
            this.lblCoreStatus.Text = "Core Status";
            this.lblCoreStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblCoreStatus.UseCustomBackColor = true;
            this.lblCoreStatus.UseCustomForeColor = true;
            // 
            // lblReaderStatus
            // 
            this.lblReaderStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.BottomLeft;
            this.lblReaderStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblReaderStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblReaderStatus.Location = new System.Drawing.Point(0, 83);
            this.lblReaderStatus.Name = "lblReaderStatus";
            this.lblReaderStatus.Size = new System.Drawing.Size(380, 51);
            this.lblReaderStatus.TabIndex = 25;
            this.lblReaderStatus.Text = "Reader Status";
            this.lblReaderStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblReaderStatus.UseCustomBackColor = true;
            this.lblReaderStatus.UseCustomForeColor = true;
            // 
            // lblReaderState
            // 
            this.lblReaderState.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.BottomLeft;
            this.lblReaderState.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblReaderState.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblReaderState.Location = new System.Drawing.Point(0, 32);
            this.lblReaderState.Name = "lblReaderState";
            this.lblReaderState.Size = new System.Drawing.Size(380, 51);
            this.lblReaderState.TabIndex = 24;
            this.lblReaderState.Text = "Reader State";
            this.lblReaderState.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblReaderState.UseCustomBackColor = true;
            this.lblReaderState.UseCustomForeColor = true;
            // 
            // lblHardwareStatus
            // 
            this.lblHardwareStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.BottomLeft;
            this.lblHardwareStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblHardwareStatus.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblHardwareStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblHardwareStatus.Location = new System.Drawing.Point(0, 0);
            this.lblHardwareStatus.Name = "lblHardwareStatus";
            this.lblHardwareStatus.Size = new System.Drawing.Size(380, 32);
            this.lblHardwareStatus.TabIndex = 26;
            this.lblHardwareStatus.Text = "Hardware Status";
            this.lblHardwareStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tmrFlash
            // 
            this.tmrFlash.Interval = 500;
            // 
            // HardwareStatus
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlHardwareStatus);
            this.Name = "HardwareStatus";
            this.Size = new System.Drawing.Size(380, 309);
            this.pnlHardwareStatus.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private MetroFramework.Controls.MetroPanel pnlHardwareStatus;
        private FlashingMetroLabel lblInternetStatus;
        private FlashingMetroLabel lblGPSStatus;
        private FlashingMetroLabel lblCoreStatus;
        private FlashingMetroLabel lblReaderStatus;
        private FlashingMetroLabel lblReaderState;
        private MetroFramework.Controls.MetroLabel lblHardwareStatus;
        private System.Windows.Forms.Timer tmrFlash;
    }
}
