namespace AlbeRia
{
    partial class MainForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.tmrStartup = new System.Windows.Forms.Timer(this.components);
            this.metroStyleManager = new MetroFramework.Components.MetroStyleManager(this.components);
            this.btnMainInterface = new MetroFramework.Controls.MetroButton();
            this.btnExit = new MetroFramework.Controls.MetroButton();
            this.btnSettings = new MetroFramework.Controls.MetroButton();
            this.btnLogIn = new MetroFramework.Controls.MetroButton();
            this.btnAbout = new MetroFramework.Controls.MetroButton();
            this.pnlHardwareStatus = new MetroFramework.Controls.MetroPanel();
            this.hardwareStatus = new AlbeRia.Forms.HardwareStatus();
            this.pbHeader = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.metroStyleManager)).BeginInit();
            this.pnlHardwareStatus.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbHeader)).BeginInit();
            this.SuspendLayout();
            // 
            // tmrStartup
            // 
            this.tmrStartup.Tick += new System.EventHandler(this.tmrStartup_Tick);
            // 
            // metroStyleManager
            // 
            this.metroStyleManager.Owner = null;
            // 
            // btnMainInterface
            // 
            this.btnMainInterface.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMainInterface.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnMainInterface.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnMainInterface.Location = new System.Drawing.Point(323, 215);
            this.btnMainInterface.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnMainInterface.MaximumSize = new System.Drawing.Size(1365, 945);
            this.btnMainInterface.Name = "btnMainInterface";
            this.btnMainInterface.Size = new System.Drawing.Size(845, 197);
            this.btnMainInterface.TabIndex = 1;
            this.btnMainInterface.Text = "Main";
            this.btnMainInterface.UseSelectable = true;
            this.btnMainInterface.Click += new System.EventHandler(this.btnMoveBoat_Click);
            // 
            // btnExit
            // 
            this.btnExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnExit.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnExit.Location = new System.Drawing.Point(31, 839);
            this.btnExit.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnExit.Name = "btnExit";
            this.btnExit.Size = new System.Drawing.Size(189, 78);
            this.btnExit.TabIndex = 4;
            this.btnExit.Text = "Exit";
            this.btnExit.UseSelectable = true;
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
            // 
            // btnSettings
            // 
            this.btnSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSettings.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnSettings.Location = new System.Drawing.Point(1149, 674);
            this.btnSettings.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.Size = new System.Drawing.Size(189, 78);
            this.btnSettings.TabIndex = 5;
            this.btnSettings.Text = "Settings/Debug";
            this.btnSettings.UseSelectable = true;
            this.btnSettings.Visible = false;
            this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
            // 
            // btnLogIn
            // 
            this.btnLogIn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLogIn.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnLogIn.Location = new System.Drawing.Point(1149, 839);
            this.btnLogIn.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnLogIn.Name = "btnLogIn";
            this.btnLogIn.Size = new System.Drawing.Size(189, 78);
            this.btnLogIn.TabIndex = 6;
            this.btnLogIn.Text = "Log In";
            this.btnLogIn.UseSelectable = true;
            this.btnLogIn.Click += new System.EventHandler(this.btnLogin_Click);
            // 
            // btnAbout
            // 
            this.btnAbout.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAbout.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnAbout.Location = new System.Drawing.Point(1149, 759);
            this.btnAbout.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnAbout.Name = "btnAbout";
            this.btnAbout.Size = new System.Drawing.Size(189, 78);
            this.btnAbout.TabIndex = 7;
            this.btnAbout.Text = "About";
            this.btnAbout.UseSelectable = true;
            this.btnAbout.Click += new System.EventHandler(this.btnAbout_Click);
            // 
            // pnlHardwareStatus
            // 
            this.pnlHardwareStatus.Controls.Add(this.hardwareStatus);
            this.pnlHardwareStatus.HorizontalScrollbarBarColor = true;
            this.pnlHardwareStatus.HorizontalScrollbarHighlightOnWheel = false;
            this.pnlHardwareStatus.HorizontalScrollbarSize = 12;
            this.pnlHardwareStatus.Location = new System.Drawing.Point(416, 420);
            this.pnlHardwareStatus.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.pnlHardwareStatus.Name = "pnlHardwareStatus";
            this.pnlHardwareStatus.Size = new System.Drawing.Size(657, 363);
            this.pnlHardwareStatus.TabIndex = 8;
            this.pnlHardwareStatus.VerticalScrollbarBarColor = true;
            this.pnlHardwareStatus.VerticalScrollbarHighlightOnWheel = false;
            this.pnlHardwareStatus.VerticalScrollbarSize = 13;
            // 
            // hardwareStatus
            // 
            this.hardwareStatus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.hardwareStatus.Location = new System.Drawing.Point(0, 0);
            this.hardwareStatus.Margin = new System.Windows.Forms.Padding(0);
            this.hardwareStatus.Name = "hardwareStatus";
            this.hardwareStatus.Size = new System.Drawing.Size(657, 363);
            this.hardwareStatus.TabIndex = 2;
            this.hardwareStatus.UseSelectable = true;
            this.hardwareStatus.Load += new System.EventHandler(this.hardwareStatus_Load);
            // 
            // pbHeader
            // 
            this.pbHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pbHeader.Image = global::AlbeRia.Properties.Resources.ZalreRoHeaderMidScaled;
            this.pbHeader.Location = new System.Drawing.Point(27, 37);
            this.pbHeader.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.pbHeader.Name = "pbHeader";
            this.pbHeader.Size = new System.Drawing.Size(1311, 171);
            this.pbHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbHeader.TabIndex = 0;
            this.pbHeader.TabStop = false;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1365, 945);
            this.Controls.Add(this.btnMainInterface);
            this.Controls.Add(this.pnlHardwareStatus);
            this.Controls.Add(this.btnAbout);
            this.Controls.Add(this.btnLogIn);
            this.Controls.Add(this.btnSettings);
            this.Controls.Add(this.btnExit);
            this.Controls.Add(this.pbHeader);
            this.DisplayHeader = false;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.MaximumSize = new System.Drawing.Size(1365, 945);
            this.Name = "MainForm";
            this.Padding = new System.Windows.Forms.Padding(27, 37, 27, 25);
            this.Resizable = false;
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.metroStyleManager)).EndInit();
            this.pnlHardwareStatus.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbHeader)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Timer tmrStartup;
        private System.Windows.Forms.PictureBox pbHeader;
        private MetroFramework.Components.MetroStyleManager metroStyleManager;
        private MetroFramework.Controls.MetroButton btnMainInterface;
        private MetroFramework.Controls.MetroButton btnExit;
        private MetroFramework.Controls.MetroButton btnSettings;
        private MetroFramework.Controls.MetroButton btnLogIn;
        private MetroFramework.Controls.MetroButton btnAbout;
        private MetroFramework.Controls.MetroPanel pnlHardwareStatus;
        private AlbeRia.Forms.HardwareStatus hardwareStatus;
    }
}
