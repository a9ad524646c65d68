namespace AlbeRia
{
    partial class SettingsDebugForm 
    {
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose( bool disposing )
        {
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( SettingsDebugForm ) );
            this.metroStyleManager = new MetroFramework.Components.MetroStyleManager(this.components);
            this.btnBack = new MetroFramework.Controls.MetroButton();
            this.pbHeader = new System.Windows.Forms.PictureBox();
            this.tabControl = new MetroFramework.Controls.MetroTabControl();
            this.tabPageSettings = new MetroFramework.Controls.MetroTabPage();
            this.simplifiedSettings = new AlbeRia.SimplifiedSettings();
            this.tabPageAllSettings = new MetroFramework.Controls.MetroTabPage();
            this.settingsManager = new AlbeRia.SettingsManager();
            this.tabPageLocation = new MetroFramework.Controls.MetroTabPage();
            this.locationServerSerialDebug = new ZalraRex.SerialDeviceDebug();
            this.tabPageDebug = new MetroFramework.Controls.MetroTabPage();
            this.systemDebug = new ZalraRex.SystemDebug();
            ((System.ComponentModel.ISupportInitialize)(this.metroStyleManager)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHeader)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabPageSettings.SuspendLayout();
            this.tabPageAllSettings.SuspendLayout();
            this.tabPageLocation.SuspendLayout();
            this.tabPageDebug.SuspendLayout();
            this.SuspendLayout();
            // 
            // metroStyleManager
            // 
            this.metroStyleManager.Owner = null;
            // 
            // btnBack
            // 
            this.btnBack.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnBack.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnBack.Location = new System.Drawing.Point(20, 557);
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(743, 63);
            this.btnBack.TabIndex = 4;
            this.btnBack.Text = "Back";
            this.btnBack.UseSelectable = true;
            this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
            // 
            // pbHeader
            // 
            this.pbHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pbHeader.Image = global::AlbeRia.Properties.Resources.ZalreRoHeaderMidScaled;
            this.pbHeader.Location = new System.Drawing.Point(20, 30);
            this.pbHeader.Name = "pbHeader";
            this.pbHeader.Size = new System.Drawing.Size(743, 139);
            this.pbHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbHeader.TabIndex = 0;
            this.pbHeader.TabStop = false;
            // 
            // tabControl
            // 
            this.tabControl.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tabControl.Controls.Add(this.tabPageSettings);
            this.tabControl.Controls.Add(this.tabPageAllSettings);
            this.tabControl.Controls.Add(this.tabPageLocation);
            this.tabControl.Controls.Add(this.tabPageDebug);
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.FontSize = MetroFramework.MetroTabControlSize.Tall;
            this.tabControl.FontWeight = MetroFramework.MetroTabControlWeight.Bold;
            this.tabControl.HotTrack = true;
            this.tabControl.Location = new System.Drawing.Point(20, 169);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(743, 388);
            this.tabControl.TabIndex = 5;
            this.tabControl.UseSelectable = true;
            this.tabControl.SelectedIndexChanged += new System.EventHandler(this.tabControl_SelectedIndexChanged);
            // 
            // tabPageSettings
            // 
            this.tabPageSettings.Controls.Add(this.simplifiedSettings);
            this.tabPageSettings.HorizontalScrollbarBarColor = true;
            this.tabPageSettings.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPageSettings.HorizontalScrollbarSize = 10;
            this.tabPageSettings.Location = new System.Drawing.Point(4, 47);
            this.tabPageSettings.Name = "tabPageSettings";
            this.tabPageSettings.Size = new System.Drawing.Size(735, 337);
            this.tabPageSettings.TabIndex = 6;
            this.tabPageSettings.Text = "Settings";
            this.tabPageSettings.VerticalScrollbarBarColor = true;
            this.tabPageSettings.VerticalScrollbarHighlightOnWheel = false;
            this.tabPageSettings.VerticalScrollbarSize = 10;
            // 
            // simplifiedSettings
            // 
            this.simplifiedSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.simplifiedSettings.Location = new System.Drawing.Point(0, 0);
            this.simplifiedSettings.Margin = new System.Windows.Forms.Padding(4);
            this.simplifiedSettings.Name = "simplifiedSettings";
            this.simplifiedSettings.Size = new System.Drawing.Size(735, 337);
            this.simplifiedSettings.TabIndex = 2;
            this.simplifiedSettings.UseSelectable = true;
            // 
            // tabPageAllSettings
            // 
            this.tabPageAllSettings.Controls.Add(this.settingsManager);
            this.tabPageAllSettings.HorizontalScrollbarBarColor = true;
            this.tabPageAllSettings.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPageAllSettings.HorizontalScrollbarSize = 0;
            this.tabPageAllSettings.Location = new System.Drawing.Point(4, 47);
            this.tabPageAllSettings.Name = "tabPageAllSettings";
            this.tabPageAllSettings.Size = new System.Drawing.Size(975, 464);
            this.tabPageAllSettings.TabIndex = 0;
            this.tabPageAllSettings.Text = "All Settings";
            this.tabPageAllSettings.VerticalScrollbarBarColor = true;
            this.tabPageAllSettings.VerticalScrollbarHighlightOnWheel = false;
            this.tabPageAllSettings.VerticalScrollbarSize = 0;
            // 
            // settingsManager
            // 
            this.settingsManager.Dock = System.Windows.Forms.DockStyle.Fill;
            this.settingsManager.Location = new System.Drawing.Point(0, 0);
            this.settingsManager.Margin = new System.Windows.Forms.Padding(4);
            this.settingsManager.Name = "settingsManager";
            this.settingsManager.Size = new System.Drawing.Size(975, 464);
            this.settingsManager.TabIndex = 2;
            this.settingsManager.UseSelectable = true;
            // 
            // tabPageLocation
            // 
            this.tabPageLocation.Controls.Add(this.locationServerSerialDebug);
            this.tabPageLocation.HorizontalScrollbarBarColor = true;
            this.tabPageLocation.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPageLocation.HorizontalScrollbarSize = 0;
            this.tabPageLocation.Location = new System.Drawing.Point(4, 47);
            this.tabPageLocation.Name = "tabPageLocation";
            this.tabPageLocation.Size = new System.Drawing.Size(975, 464);
            this.tabPageLocation.TabIndex = 5;
            this.tabPageLocation.Text = "Location";
            this.tabPageLocation.VerticalScrollbarBarColor = true;
            this.tabPageLocation.VerticalScrollbarHighlightOnWheel = false;
            this.tabPageLocation.VerticalScrollbarSize = 0;
            // 
            // locationServerSerialDebug
            // 
            this.locationServerSerialDebug.Dock = System.Windows.Forms.DockStyle.Fill;
            this.locationServerSerialDebug.Location = new System.Drawing.Point(0, 0);
            this.locationServerSerialDebug.Margin = new System.Windows.Forms.Padding(4);
            this.locationServerSerialDebug.Name = "locationServerSerialDebug";
            this.locationServerSerialDebug.Size = new System.Drawing.Size(975, 464);
            this.locationServerSerialDebug.TabIndex = 2;
            // 
            // tabPageDebug
            // 
            this.tabPageDebug.Controls.Add(this.systemDebug);
            this.tabPageDebug.HorizontalScrollbarBarColor = true;
            this.tabPageDebug.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPageDebug.HorizontalScrollbarSize = 0;
            this.tabPageDebug.Location = new System.Drawing.Point(4, 47);
            this.tabPageDebug.Name = "tabPageDebug";
            this.tabPageDebug.Size = new System.Drawing.Size(975, 464);
            this.tabPageDebug.TabIndex = 4;
            this.tabPageDebug.Text = "Debug";
            this.tabPageDebug.VerticalScrollbarBarColor = true;
            this.tabPageDebug.VerticalScrollbarHighlightOnWheel = false;
            this.tabPageDebug.VerticalScrollbarSize = 0;
            // 
            // systemDebug
            // 
            this.systemDebug.Dock = System.Windows.Forms.DockStyle.Fill;
            this.systemDebug.Location = new System.Drawing.Point(0, 0);
            this.systemDebug.Margin = new System.Windows.Forms.Padding(4);
            this.systemDebug.Name = "systemDebug";
            this.systemDebug.Size = new System.Drawing.Size(975, 464);
            this.systemDebug.TabIndex = 2;
            this.systemDebug.UseSelectable = true;
            // 
            // SettingsDebugForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(783, 640);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.btnBack);
            this.Controls.Add(this.pbHeader);
            this.DisplayHeader = false;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximumSize = new System.Drawing.Size(1024, 768);
            this.Name = "SettingsDebugForm";
            this.Padding = new System.Windows.Forms.Padding(20, 30, 20, 20);
            this.Resizable = false;
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            ((System.ComponentModel.ISupportInitialize)(this.metroStyleManager)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHeader)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tabPageSettings.ResumeLayout(false);
            this.tabPageAllSettings.ResumeLayout(false);
            this.tabPageLocation.ResumeLayout(false);
            this.tabPageDebug.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.PictureBox pbHeader;
        private MetroFramework.Components.MetroStyleManager metroStyleManager;
        private MetroFramework.Controls.MetroButton btnBack;
        private MetroFramework.Controls.MetroTabControl tabControl;
        private MetroFramework.Controls.MetroTabPage tabPageAllSettings;
        private SettingsManager settingsManager;
        private MetroFramework.Controls.MetroTabPage tabPageDebug;
        private ZalraRex.SystemDebug systemDebug;
        private MetroFramework.Controls.MetroTabPage tabPageLocation;
        private ZalraRex.SerialDeviceDebug locationServerSerialDebug;
        private MetroFramework.Controls.MetroTabPage tabPageSettings;
        private SimplifiedSettings simplifiedSettings;
        private System.ComponentModel.IContainer components = null;
    }
}
