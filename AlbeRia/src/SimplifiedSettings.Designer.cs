namespace AlbeRia
{
	partial class SimplifiedSettings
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
			this.panelValues = new MetroFramework.Controls.MetroPanel();
			this.bigButtonCheckBoxDarkMode = new ZalraRex.BigButtonCheckBox();
			this.label3 = new MetroFramework.Controls.MetroLabel();
			this.bigButtonNumericEditLostTime = new ZalraRex.BigButtonNumericEdit();
			this.label9 = new MetroFramework.Controls.MetroLabel();
			this.lblTagAcquireDebounceCount = new MetroFramework.Controls.MetroLabel();
			this.bigButtonNumericEditAcquireDebounceCount = new ZalraRex.BigButtonNumericEdit();
			this.bigButtonNumericEditRFIDAntennaNumber = new ZalraRex.BigButtonNumericEdit();
			this.bigButtonNumericEditRFIDAntenna1Power = new ZalraRex.BigButtonNumericEdit();
			this.onScreenKeyboardButton = new ZalraRex.OnScreenKeyboardButton();
			this.panelLabels = new MetroFramework.Controls.MetroPanel();
			this.label2 = new MetroFramework.Controls.MetroLabel();
			this.lblDarkMode = new MetroFramework.Controls.MetroLabel();
			this.lblTagAcquireDebounce = new MetroFramework.Controls.MetroLabel();
			this.label1 = new MetroFramework.Controls.MetroLabel();
			this.label4 = new MetroFramework.Controls.MetroLabel();
			this.panelValues.SuspendLayout();
			this.panelLabels.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelValues
			// 
			this.panelValues.Controls.Add(this.bigButtonCheckBoxDarkMode);
			this.panelValues.Controls.Add(this.label3);
			this.panelValues.Controls.Add(this.bigButtonNumericEditLostTime);
			this.panelValues.Controls.Add(this.label9);
			this.panelValues.Controls.Add(this.lblTagAcquireDebounceCount);
			this.panelValues.Controls.Add(this.bigButtonNumericEditAcquireDebounceCount);
			this.panelValues.Controls.Add(this.bigButtonNumericEditRFIDAntennaNumber);
			this.panelValues.Controls.Add(this.bigButtonNumericEditRFIDAntenna1Power);
			this.panelValues.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelValues.HorizontalScrollbarBarColor = true;
			this.panelValues.HorizontalScrollbarHighlightOnWheel = false;
			this.panelValues.HorizontalScrollbarSize = 10;
			this.panelValues.Location = new System.Drawing.Point(246, 0);
			this.panelValues.Name = "panelValues";
			this.panelValues.Size = new System.Drawing.Size(357, 552);
			this.panelValues.TabIndex = 5;
			this.panelValues.VerticalScrollbarBarColor = true;
			this.panelValues.VerticalScrollbarHighlightOnWheel = false;
			this.panelValues.VerticalScrollbarSize = 10;
			// 
			// bigButtonCheckBoxDarkMode
			// 
			this.bigButtonCheckBoxDarkMode.Checked = false;
			this.bigButtonCheckBoxDarkMode.Location = new System.Drawing.Point(6, 219);
			this.bigButtonCheckBoxDarkMode.Name = "bigButtonCheckBoxDarkMode";
			this.bigButtonCheckBoxDarkMode.Size = new System.Drawing.Size(42, 37);
			this.bigButtonCheckBoxDarkMode.TabIndex = 19;
			this.bigButtonCheckBoxDarkMode.UseSelectable = true;
			// 
			// label3
			// 
			this.label3.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.label3.FontWeight = MetroFramework.MetroLabelWeight.Regular;
			this.label3.Location = new System.Drawing.Point(204, 171);
			this.label3.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(73, 37);
			this.label3.TabIndex = 29;
			this.label3.Text = "MS";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// bigButtonNumericEditLostTime
			// 
			this.bigButtonNumericEditLostTime.Location = new System.Drawing.Point(3, 177);
			this.bigButtonNumericEditLostTime.Name = "bigButtonNumericEditLostTime";
			this.bigButtonNumericEditLostTime.Size = new System.Drawing.Size(352, 31);
			this.bigButtonNumericEditLostTime.TabIndex = 18;
			this.bigButtonNumericEditLostTime.UseSelectable = true;
			// 
			// label9
			// 
			this.label9.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.label9.Location = new System.Drawing.Point(193, 78);
			this.label9.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(88, 37);
			this.label9.TabIndex = 28;
			this.label9.Text = "dBm";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblTagAcquireDebounceCount
			// 
			this.lblTagAcquireDebounceCount.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.lblTagAcquireDebounceCount.FontWeight = MetroFramework.MetroLabelWeight.Regular;
			this.lblTagAcquireDebounceCount.Location = new System.Drawing.Point(204, 127);
			this.lblTagAcquireDebounceCount.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.lblTagAcquireDebounceCount.Name = "lblTagAcquireDebounceCount";
			this.lblTagAcquireDebounceCount.Size = new System.Drawing.Size(84, 37);
			this.lblTagAcquireDebounceCount.TabIndex = 26;
			this.lblTagAcquireDebounceCount.Text = "# READS";
			this.lblTagAcquireDebounceCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblTagAcquireDebounceCount.Click += new System.EventHandler(this.lblTagAcquireDebounceTimeMS_Click);
			// 
			// bigButtonNumericEditAcquireDebounceCount
			// 
			this.bigButtonNumericEditAcquireDebounceCount.Location = new System.Drawing.Point(3, 130);
			this.bigButtonNumericEditAcquireDebounceCount.Name = "bigButtonNumericEditAcquireDebounceCount";
			this.bigButtonNumericEditAcquireDebounceCount.Size = new System.Drawing.Size(352, 31);
			this.bigButtonNumericEditAcquireDebounceCount.TabIndex = 12;
			this.bigButtonNumericEditAcquireDebounceCount.UseSelectable = true;
			// 
			// bigButtonNumericEditRFIDAntennaNumber
			// 
			this.bigButtonNumericEditRFIDAntennaNumber.Location = new System.Drawing.Point(3, 33);
			this.bigButtonNumericEditRFIDAntennaNumber.Name = "bigButtonNumericEditRFIDAntennaNumber";
			this.bigButtonNumericEditRFIDAntennaNumber.Size = new System.Drawing.Size(352, 31);
			this.bigButtonNumericEditRFIDAntennaNumber.TabIndex = 9;
			this.bigButtonNumericEditRFIDAntennaNumber.UseSelectable = true;
			// 
			// bigButtonNumericEditRFIDAntenna1Power
			// 
			this.bigButtonNumericEditRFIDAntenna1Power.Location = new System.Drawing.Point(3, 80);
			this.bigButtonNumericEditRFIDAntenna1Power.Name = "bigButtonNumericEditRFIDAntenna1Power";
			this.bigButtonNumericEditRFIDAntenna1Power.Size = new System.Drawing.Size(352, 31);
			this.bigButtonNumericEditRFIDAntenna1Power.TabIndex = 1;
			this.bigButtonNumericEditRFIDAntenna1Power.UseSelectable = true;
			// 
			// onScreenKeyboardButton
			// 
			this.onScreenKeyboardButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.onScreenKeyboardButton.FocusControl = null;
			this.onScreenKeyboardButton.Location = new System.Drawing.Point(8, 489);
			this.onScreenKeyboardButton.Name = "onScreenKeyboardButton";
			this.onScreenKeyboardButton.Size = new System.Drawing.Size(67, 60);
			this.onScreenKeyboardButton.TabIndex = 23;
			this.onScreenKeyboardButton.UseSelectable = true;
			this.onScreenKeyboardButton.Load += new System.EventHandler(this.onScreenKeyboardButton_Load);
			// 
			// panelLabels
			// 
			this.panelLabels.Controls.Add(this.label2);
			this.panelLabels.Controls.Add(this.lblDarkMode);
			this.panelLabels.Controls.Add(this.lblTagAcquireDebounce);
			this.panelLabels.Controls.Add(this.label1);
			this.panelLabels.Controls.Add(this.label4);
			this.panelLabels.Controls.Add(this.onScreenKeyboardButton);
			this.panelLabels.Dock = System.Windows.Forms.DockStyle.Left;
			this.panelLabels.HorizontalScrollbarBarColor = true;
			this.panelLabels.HorizontalScrollbarHighlightOnWheel = false;
			this.panelLabels.HorizontalScrollbarSize = 10;
			this.panelLabels.Location = new System.Drawing.Point(0, 0);
			this.panelLabels.Name = "panelLabels";
			this.panelLabels.Size = new System.Drawing.Size(246, 552);
			this.panelLabels.TabIndex = 4;
			this.panelLabels.VerticalScrollbarBarColor = true;
			this.panelLabels.VerticalScrollbarHighlightOnWheel = false;
			this.panelLabels.VerticalScrollbarSize = 10;
			// 
			// label2
			// 
			this.label2.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.label2.FontWeight = MetroFramework.MetroLabelWeight.Bold;
			this.label2.Location = new System.Drawing.Point(5, 159);
			this.label2.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(238, 57);
			this.label2.TabIndex = 17;
			this.label2.Text = "Tag Lost Debounce";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblDarkMode
			// 
			this.lblDarkMode.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.lblDarkMode.FontWeight = MetroFramework.MetroLabelWeight.Bold;
			this.lblDarkMode.Location = new System.Drawing.Point(5, 219);
			this.lblDarkMode.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.lblDarkMode.Name = "lblDarkMode";
			this.lblDarkMode.Size = new System.Drawing.Size(238, 37);
			this.lblDarkMode.TabIndex = 18;
			this.lblDarkMode.Text = "Dark Mode";
			this.lblDarkMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblTagAcquireDebounce
			// 
			this.lblTagAcquireDebounce.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.lblTagAcquireDebounce.FontWeight = MetroFramework.MetroLabelWeight.Bold;
			this.lblTagAcquireDebounce.Location = new System.Drawing.Point(5, 118);
			this.lblTagAcquireDebounce.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.lblTagAcquireDebounce.Name = "lblTagAcquireDebounce";
			this.lblTagAcquireDebounce.Size = new System.Drawing.Size(238, 57);
			this.lblTagAcquireDebounce.TabIndex = 10;
			this.lblTagAcquireDebounce.Text = "Tag Acquire Debounce";
			this.lblTagAcquireDebounce.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label1
			// 
			this.label1.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.label1.FontWeight = MetroFramework.MetroLabelWeight.Bold;
			this.label1.Location = new System.Drawing.Point(8, 20);
			this.label1.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(238, 57);
			this.label1.TabIndex = 9;
			this.label1.Text = "RFID Antenna Number";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label4
			// 
			this.label4.FontSize = MetroFramework.MetroLabelSize.Tall;
			this.label4.FontWeight = MetroFramework.MetroLabelWeight.Bold;
			this.label4.Location = new System.Drawing.Point(9, 66);
			this.label4.Margin = new System.Windows.Forms.Padding(3, 30, 3, 0);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(237, 60);
			this.label4.TabIndex = 8;
			this.label4.Text = "RFID Antenna Power";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// SimplifiedSettings
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.panelValues);
			this.Controls.Add(this.panelLabels);
			this.Name = "SimplifiedSettings";
			this.Size = new System.Drawing.Size(603, 552);
			this.panelValues.ResumeLayout(false);
			this.panelLabels.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion
		private MetroFramework.Controls.MetroPanel panelValues;
		private ZalraRex.BigButtonNumericEdit bigButtonNumericEditRFIDAntenna1Power;
		private MetroFramework.Controls.MetroPanel panelLabels;
		private MetroFramework.Controls.MetroLabel label4;
		private ZalraRex.BigButtonNumericEdit bigButtonNumericEditRFIDAntennaNumber;
		private MetroFramework.Controls.MetroLabel label1;
		private ZalraRex.BigButtonNumericEdit bigButtonNumericEditAcquireDebounceCount;
		private MetroFramework.Controls.MetroLabel lblTagAcquireDebounce;
		private ZalraRex.OnScreenKeyboardButton onScreenKeyboardButton;
		private MetroFramework.Controls.MetroLabel label9;
		private MetroFramework.Controls.MetroLabel lblTagAcquireDebounceCount;
		private MetroFramework.Controls.MetroLabel label3;
		private ZalraRex.BigButtonNumericEdit bigButtonNumericEditLostTime;
		private MetroFramework.Controls.MetroLabel label2;
		private ZalraRex.BigButtonCheckBox bigButtonCheckBoxDarkMode;
		private MetroFramework.Controls.MetroLabel lblDarkMode;
	}
}
