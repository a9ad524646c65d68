namespace AlbeRia
{
    partial class OperatorInterfaceForm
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

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OperatorInterfaceForm));
            this.tmrStartup = new System.Windows.Forms.Timer(this.components);
            this.metroStyleManager = new MetroFramework.Components.MetroStyleManager(this.components);
            this.mainPanel = new MetroFramework.Controls.MetroPanel();
            this.tabControlMain = new MetroFramework.Controls.MetroTabControl();
            this.tabPageBoatTracker = new MetroFramework.Controls.MetroTabPage();
            this.imgReadIndicator = new System.Windows.Forms.PictureBox();
            this.webBrowser = new CefSharp.WinForms.ChromiumWebBrowser();
            this.gridBoats = new MetroFramework.Controls.MetroGrid();
            this.columnBoatsHIN = new System.Windows.Forms.DataGridViewLinkColumn();
            this.columnBoatsDealer = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnBoatsModel = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnBoatsBoatType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnBoatsMarkerVisible = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.columnBoatsStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnBoatsSelect = new System.Windows.Forms.DataGridViewButtonColumn();
            this.columnLoadAsset = new System.Windows.Forms.DataGridViewButtonColumn();
            this.columnRemoveMarker = new System.Windows.Forms.DataGridViewButtonColumn();
            this.lblProcessStatus = new MetroFramework.Controls.MetroLabel();
            this.tabPageLoadList = new MetroFramework.Controls.MetroTabPage();
            this.lblErrorLoads = new System.Windows.Forms.Label();
            this.gridLoadList = new MetroFramework.Controls.MetroGrid();
            this.columnLoadListLoad = new System.Windows.Forms.DataGridViewLinkColumn();
            this.columnLoadListDealer = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.PDF = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnLoadListStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnLoadListCompletedDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.lblOperatorCoreStatus = new AlbeRia.Forms.FlashingMetroLabel(AlbeRia.Forms.FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblOperatorInternetStatus = new AlbeRia.Forms.FlashingMetroLabel(AlbeRia.Forms.FlashingMetroLabel.LabelFlashState.Solid, 500);
            this.lblLoadList = new MetroFramework.Controls.MetroLabel();
            this.tabPagePDFViewer = new MetroFramework.Controls.MetroTabPage();
            this.lblErrorPDF = new System.Windows.Forms.Label();
            this.webBrowser2 = new CefSharp.WinForms.ChromiumWebBrowser();
            this.lblSlowInternet = new System.Windows.Forms.Label();
            this.lblOperatorStatus = new MetroFramework.Controls.MetroLabel();
            this.lblSelectedLoad = new MetroFramework.Controls.MetroLabel();
            this.btnBack = new MetroFramework.Controls.MetroButton();
            this.txtNewSearch = new MetroFramework.Controls.MetroTextBox();
            this.lblNewSearch = new MetroFramework.Controls.MetroLabel();
            this.btnNewSearch = new MetroFramework.Controls.MetroButton();
            this.btnLoadLoadList = new MetroFramework.Controls.MetroButton();
            this.btnCenterMap = new MetroFramework.Controls.MetroButton();
            this.tmrRetryMapDownload = new System.Windows.Forms.Timer(this.components);
            this.tmrRestartBoatMoveProcess = new System.Windows.Forms.Timer(this.components);
            this.btnShowAllMarkers = new MetroFramework.Controls.MetroButton();
            this.btnRefreshMap = new MetroFramework.Controls.MetroButton();
            this.btnOnScreenKeyboardHINSearch = new ZalraRex.OnScreenKeyboardButton();
            this.tmrReadIndicatorReset = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.metroStyleManager)).BeginInit();
            this.mainPanel.SuspendLayout();
            this.tabControlMain.SuspendLayout();
            this.tabPageBoatTracker.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imgReadIndicator)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridBoats)).BeginInit();
            this.tabPageLoadList.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridLoadList)).BeginInit();
            this.tabPagePDFViewer.SuspendLayout();
            this.SuspendLayout();
            // 
            // tmrStartup
            // 
            this.tmrStartup.Interval = 1000;
            this.tmrStartup.Tick += new System.EventHandler(this.tmrStartup_Tick);
            // 
            // metroStyleManager
            // 
            this.metroStyleManager.Owner = null;
            // 
            // mainPanel
            // 
            this.mainPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mainPanel.Controls.Add(this.tabControlMain);
            this.mainPanel.HorizontalScrollbarBarColor = true;
            this.mainPanel.HorizontalScrollbarHighlightOnWheel = false;
            this.mainPanel.HorizontalScrollbarSize = 12;
            this.mainPanel.Location = new System.Drawing.Point(27, 37);
            this.mainPanel.Margin = new System.Windows.Forms.Padding(4);
            this.mainPanel.Name = "mainPanel";
            this.mainPanel.Size = new System.Drawing.Size(1312, 780);
            this.mainPanel.TabIndex = 9;
            this.mainPanel.VerticalScrollbarBarColor = true;
            this.mainPanel.VerticalScrollbarHighlightOnWheel = false;
            this.mainPanel.VerticalScrollbarSize = 13;
            // 
            // tabControlMain
            // 
            this.tabControlMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControlMain.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tabControlMain.Controls.Add(this.tabPageBoatTracker);
            this.tabControlMain.Controls.Add(this.tabPageLoadList);
            this.tabControlMain.Controls.Add(this.tabPagePDFViewer);
            this.tabControlMain.FontSize = MetroFramework.MetroTabControlSize.Tall;
            this.tabControlMain.FontWeight = MetroFramework.MetroTabControlWeight.Bold;
            this.tabControlMain.HotTrack = true;
            this.tabControlMain.Location = new System.Drawing.Point(0, 0);
            this.tabControlMain.Margin = new System.Windows.Forms.Padding(4);
            this.tabControlMain.Name = "tabControlMain";
            this.tabControlMain.SelectedIndex = 0;
            this.tabControlMain.Size = new System.Drawing.Size(1312, 780);
            this.tabControlMain.TabIndex = 2;
            this.tabControlMain.UseSelectable = true;
            this.tabControlMain.SelectedIndexChanged += new System.EventHandler(this.tabControlMain_SelectedIndexChanged);
            this.tabControlMain.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabControlMain_Selecting);
            // 
            // tabPageBoatTracker
            // 
            this.tabPageBoatTracker.Controls.Add(this.imgReadIndicator);
            this.tabPageBoatTracker.Controls.Add(this.webBrowser);
            this.tabPageBoatTracker.Controls.Add(this.gridBoats);
            this.tabPageBoatTracker.Controls.Add(this.lblProcessStatus);
            this.tabPageBoatTracker.HorizontalScrollbarBarColor = true;
            this.tabPageBoatTracker.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPageBoatTracker.HorizontalScrollbarSize = 12;
            this.tabPageBoatTracker.Location = new System.Drawing.Point(4, 47);
            this.tabPageBoatTracker.Margin = new System.Windows.Forms.Padding(4);
            this.tabPageBoatTracker.Name = "tabPageBoatTracker";
            this.tabPageBoatTracker.Size = new System.Drawing.Size(1304, 729);
            this.tabPageBoatTracker.TabIndex = 0;
            this.tabPageBoatTracker.Text = "Boat Tracker";
            this.tabPageBoatTracker.VerticalScrollbarBarColor = true;
            this.tabPageBoatTracker.VerticalScrollbarHighlightOnWheel = false;
            this.tabPageBoatTracker.VerticalScrollbarSize = 13;
            // 
            // imgReadIndicator
            // 
            this.imgReadIndicator.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.imgReadIndicator.BackgroundImage = global::AlbeRia.Properties.Resources.RedCircle;
            this.imgReadIndicator.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.imgReadIndicator.Location = new System.Drawing.Point(1267, 696);
            this.imgReadIndicator.Name = "imgReadIndicator";
            this.imgReadIndicator.Size = new System.Drawing.Size(34, 34);
            this.imgReadIndicator.TabIndex = 24;
            this.imgReadIndicator.TabStop = false;
            // 
            // webBrowser
            // 
            this.webBrowser.ActivateBrowserOnCreation = false;
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 20);
            this.webBrowser.Margin = new System.Windows.Forms.Padding(4);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(1304, 676);
            this.webBrowser.TabIndex = 15;
            // 
            // gridBoats
            // 
            this.gridBoats.AllowUserToAddRows = false;
            this.gridBoats.AllowUserToDeleteRows = false;
            this.gridBoats.AllowUserToResizeRows = false;
            this.gridBoats.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.gridBoats.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.gridBoats.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.gridBoats.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised;
            this.gridBoats.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(174)))), ((int)(((byte)(219)))));
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.gridBoats.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.gridBoats.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.gridBoats.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.columnBoatsHIN,
            this.columnBoatsDealer,
            this.columnBoatsModel,
            this.columnBoatsBoatType,
            this.columnBoatsMarkerVisible,
            this.columnBoatsStatus,
            this.columnBoatsSelect,
            this.columnLoadAsset,
            this.columnRemoveMarker});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Segoe UI", 12F);
            dataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.gridBoats.DefaultCellStyle = dataGridViewCellStyle2;
            this.gridBoats.Dock = System.Windows.Forms.DockStyle.Top;
            this.gridBoats.EnableHeadersVisualStyles = false;
            this.gridBoats.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.gridBoats.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.gridBoats.Location = new System.Drawing.Point(0, 0);
            this.gridBoats.Margin = new System.Windows.Forms.Padding(4);
            this.gridBoats.Name = "gridBoats";
            this.gridBoats.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(174)))), ((int)(((byte)(219)))));
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            dataGridViewCellStyle3.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.gridBoats.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.gridBoats.RowHeadersVisible = false;
            this.gridBoats.RowHeadersWidth = 51;
            this.gridBoats.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.gridBoats.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.gridBoats.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.gridBoats.Size = new System.Drawing.Size(1304, 20);
            this.gridBoats.TabIndex = 16;
            // 
            // columnBoatsHIN
            // 
            this.columnBoatsHIN.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            this.columnBoatsHIN.DefaultCellStyle = dataGridViewCellStyle4;
            this.columnBoatsHIN.HeaderText = "HIN# / Description";
            this.columnBoatsHIN.MinimumWidth = 6;
            this.columnBoatsHIN.Name = "columnBoatsHIN";
            this.columnBoatsHIN.ReadOnly = true;
            this.columnBoatsHIN.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.columnBoatsHIN.Width = 130;
            // 
            // columnBoatsDealer
            // 
            this.columnBoatsDealer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columnBoatsDealer.HeaderText = "Dealer";
            this.columnBoatsDealer.MinimumWidth = 6;
            this.columnBoatsDealer.Name = "columnBoatsDealer";
            this.columnBoatsDealer.ReadOnly = true;
            this.columnBoatsDealer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // columnBoatsModel
            // 
            this.columnBoatsModel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columnBoatsModel.HeaderText = "Model";
            this.columnBoatsModel.MinimumWidth = 6;
            this.columnBoatsModel.Name = "columnBoatsModel";
            this.columnBoatsModel.ReadOnly = true;
            this.columnBoatsModel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // columnBoatsBoatType
            // 
            this.columnBoatsBoatType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columnBoatsBoatType.HeaderText = "Type";
            this.columnBoatsBoatType.MinimumWidth = 6;
            this.columnBoatsBoatType.Name = "columnBoatsBoatType";
            this.columnBoatsBoatType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // columnBoatsMarkerVisible
            // 
            this.columnBoatsMarkerVisible.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.columnBoatsMarkerVisible.HeaderText = "Marker";
            this.columnBoatsMarkerVisible.MinimumWidth = 6;
            this.columnBoatsMarkerVisible.Name = "columnBoatsMarkerVisible";
            this.columnBoatsMarkerVisible.Width = 63;
            // 
            // columnBoatsStatus
            // 
            this.columnBoatsStatus.FillWeight = 120F;
            this.columnBoatsStatus.HeaderText = "Status";
            this.columnBoatsStatus.MinimumWidth = 6;
            this.columnBoatsStatus.Name = "columnBoatsStatus";
            this.columnBoatsStatus.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.columnBoatsStatus.Width = 57;
            // 
            // columnBoatsSelect
            // 
            this.columnBoatsSelect.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.columnBoatsSelect.HeaderText = "Select Asset";
            this.columnBoatsSelect.MinimumWidth = 6;
            this.columnBoatsSelect.Name = "columnBoatsSelect";
            this.columnBoatsSelect.Width = 110;
            // 
            // columnLoadAsset
            // 
            this.columnLoadAsset.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.columnLoadAsset.HeaderText = "Load Asset";
            this.columnLoadAsset.MinimumWidth = 6;
            this.columnLoadAsset.Name = "columnLoadAsset";
            this.columnLoadAsset.Width = 95;
            // 
            // columnRemoveMarker
            // 
            this.columnRemoveMarker.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.columnRemoveMarker.HeaderText = "Hide";
            this.columnRemoveMarker.MinimumWidth = 6;
            this.columnRemoveMarker.Name = "columnRemoveMarker";
            this.columnRemoveMarker.Width = 50;
            // 
            // lblProcessStatus
            // 
            this.lblProcessStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblProcessStatus.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblProcessStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblProcessStatus.Location = new System.Drawing.Point(0, 696);
            this.lblProcessStatus.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblProcessStatus.Name = "lblProcessStatus";
            this.lblProcessStatus.Size = new System.Drawing.Size(1304, 33);
            this.lblProcessStatus.TabIndex = 17;
            this.lblProcessStatus.Text = "123456789012345678901234567890123456789012345678901234567890123456789012345678901" +
                "234567890123456789012345678901234567890";
            this.lblProcessStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblProcessStatus.UseCustomBackColor = true;
            this.lblProcessStatus.UseCustomForeColor = true;
            // 
            // tabPageLoadList
            // 
            this.tabPageLoadList.Controls.Add(this.lblErrorLoads);
            this.tabPageLoadList.Controls.Add(this.gridLoadList);
            this.tabPageLoadList.Controls.Add(this.lblLoadList);
            this.tabPageLoadList.HorizontalScrollbarBarColor = true;
            this.tabPageLoadList.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPageLoadList.HorizontalScrollbarSize = 10;
            this.tabPageLoadList.Location = new System.Drawing.Point(4, 47);
            this.tabPageLoadList.Margin = new System.Windows.Forms.Padding(4);
            this.tabPageLoadList.Name = "tabPageLoadList";
            this.tabPageLoadList.Size = new System.Drawing.Size(1304, 729);
            this.tabPageLoadList.TabIndex = 1;
            this.tabPageLoadList.Text = "Load List";
            this.tabPageLoadList.VerticalScrollbarBarColor = true;
            this.tabPageLoadList.VerticalScrollbarHighlightOnWheel = false;
            this.tabPageLoadList.VerticalScrollbarSize = 10;
            // 
            // lblErrorLoads
            // 
            this.lblErrorLoads.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(50)))), ((int)(((byte)(50)))), ((int)(((byte)(51)))));
            this.lblErrorLoads.Font = new System.Drawing.Font("Microsoft Sans Serif", 18F);
            this.lblErrorLoads.ForeColor = System.Drawing.Color.Red;
            this.lblErrorLoads.Location = new System.Drawing.Point(464, 293);
            this.lblErrorLoads.Name = "lblErrorLoads";
            this.lblErrorLoads.Size = new System.Drawing.Size(404, 164);
            this.lblErrorLoads.TabIndex = 23;
            this.lblErrorLoads.Text = "No Internet Connection Unable to View Loads\r\n";
            this.lblErrorLoads.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblErrorLoads.Visible = false;
            // 
            // gridLoadList
            // 
            this.gridLoadList.AllowUserToAddRows = false;
            this.gridLoadList.AllowUserToDeleteRows = false;
            this.gridLoadList.AllowUserToResizeColumns = false;
            this.gridLoadList.AllowUserToResizeRows = false;
            this.gridLoadList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.gridLoadList.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.gridLoadList.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.gridLoadList.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised;
            this.gridLoadList.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(174)))), ((int)(((byte)(219)))));
            dataGridViewCellStyle5.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.gridLoadList.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle5;
            this.gridLoadList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.gridLoadList.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.columnLoadListLoad,
            this.columnLoadListDealer,
            this.PDF,
            this.columnLoadListStatus,
            this.columnLoadListCompletedDate});
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Segoe UI", 12F);
            dataGridViewCellStyle6.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.gridLoadList.DefaultCellStyle = dataGridViewCellStyle6;
            this.gridLoadList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridLoadList.EnableHeadersVisualStyles = false;
            this.gridLoadList.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.gridLoadList.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.gridLoadList.Location = new System.Drawing.Point(0, 63);
            this.gridLoadList.Margin = new System.Windows.Forms.Padding(4);
            this.gridLoadList.Name = "gridLoadList";
            this.gridLoadList.ReadOnly = true;
            this.gridLoadList.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(174)))), ((int)(((byte)(219)))));
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            dataGridViewCellStyle8.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.gridLoadList.RowHeadersDefaultCellStyle = dataGridViewCellStyle8;
            this.gridLoadList.RowHeadersVisible = false;
            this.gridLoadList.RowHeadersWidth = 51;
            this.gridLoadList.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.gridLoadList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.gridLoadList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.gridLoadList.Size = new System.Drawing.Size(1304, 666);
            this.gridLoadList.TabIndex = 13;
            // 
            // columnLoadListLoad
            // 
            this.columnLoadListLoad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            this.columnLoadListLoad.DefaultCellStyle = dataGridViewCellStyle7;
            this.columnLoadListLoad.FillWeight = 120F;
            this.columnLoadListLoad.HeaderText = "Group Number";
            this.columnLoadListLoad.MinimumWidth = 6;
            this.columnLoadListLoad.Name = "columnLoadListLoad";
            this.columnLoadListLoad.ReadOnly = true;
            // 
            // columnLoadListDealer
            // 
            this.columnLoadListDealer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columnLoadListDealer.HeaderText = "Ship Group";
            this.columnLoadListDealer.MinimumWidth = 6;
            this.columnLoadListDealer.Name = "columnLoadListDealer";
            this.columnLoadListDealer.ReadOnly = true;
            // 
            // PDF
            // 
            this.PDF.HeaderText = "PDF";
            this.PDF.MinimumWidth = 6;
            this.PDF.Name = "PDF";
            this.PDF.ReadOnly = true;
            this.PDF.Width = 76;
            // 
            // columnLoadListStatus
            // 
            this.columnLoadListStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columnLoadListStatus.FillWeight = 40F;
            this.columnLoadListStatus.HeaderText = "Status";
            this.columnLoadListStatus.MinimumWidth = 6;
            this.columnLoadListStatus.Name = "columnLoadListStatus";
            this.columnLoadListStatus.ReadOnly = true;
            // 
            // columnLoadListCompletedDate
            // 
            this.columnLoadListCompletedDate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columnLoadListCompletedDate.FillWeight = 60F;
            this.columnLoadListCompletedDate.HeaderText = "Completed Date";
            this.columnLoadListCompletedDate.MinimumWidth = 6;
            this.columnLoadListCompletedDate.Name = "columnLoadListCompletedDate";
            this.columnLoadListCompletedDate.ReadOnly = true;
            // 
            // lblLoadList
            // 
            this.lblLoadList.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblLoadList.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblLoadList.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblLoadList.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblLoadList.Location = new System.Drawing.Point(0, 0);
            this.lblLoadList.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLoadList.Name = "lblLoadList";
            this.lblLoadList.Size = new System.Drawing.Size(1304, 63);
            this.lblLoadList.TabIndex = 18;
            this.lblLoadList.Text = "Load List";
            this.lblLoadList.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tabPagePDFViewer
            // 
            this.tabPagePDFViewer.Controls.Add(this.lblErrorPDF);
            this.tabPagePDFViewer.Controls.Add(this.webBrowser2);
            this.tabPagePDFViewer.HorizontalScrollbarBarColor = true;
            this.tabPagePDFViewer.HorizontalScrollbarHighlightOnWheel = false;
            this.tabPagePDFViewer.HorizontalScrollbarSize = 10;
            this.tabPagePDFViewer.Location = new System.Drawing.Point(4, 47);
            this.tabPagePDFViewer.Name = "tabPagePDFViewer";
            this.tabPagePDFViewer.Size = new System.Drawing.Size(1304, 729);
            this.tabPagePDFViewer.TabIndex = 2;
            this.tabPagePDFViewer.Text = "PDF Viewer";
            this.tabPagePDFViewer.VerticalScrollbarBarColor = true;
            this.tabPagePDFViewer.VerticalScrollbarHighlightOnWheel = false;
            this.tabPagePDFViewer.VerticalScrollbarSize = 10;
            // 
            // lblErrorPDF
            // 
            this.lblErrorPDF.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(50)))), ((int)(((byte)(50)))), ((int)(((byte)(51)))));
            this.lblErrorPDF.Font = new System.Drawing.Font("Microsoft Sans Serif", 18F);
            this.lblErrorPDF.ForeColor = System.Drawing.Color.Red;
            this.lblErrorPDF.Location = new System.Drawing.Point(464, 293);
            this.lblErrorPDF.Name = "lblErrorPDF";
            this.lblErrorPDF.Size = new System.Drawing.Size(404, 164);
            this.lblErrorPDF.TabIndex = 16;
            this.lblErrorPDF.Text = "No Internet Connection Unable to Display PDF";
            this.lblErrorPDF.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblErrorPDF.Visible = false;
            // 
            // webBrowser2
            // 
            this.webBrowser2.ActivateBrowserOnCreation = false;
            this.webBrowser2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser2.Location = new System.Drawing.Point(0, 0);
            this.webBrowser2.Margin = new System.Windows.Forms.Padding(4);
            this.webBrowser2.Name = "webBrowser2";
            this.webBrowser2.Size = new System.Drawing.Size(1304, 729);
            this.webBrowser2.TabIndex = 15;
            // 
            // lblSlowInternet
            // 
            this.lblSlowInternet.Font = new System.Drawing.Font("Microsoft Sans Serif", 15F);
            this.lblSlowInternet.ForeColor = System.Drawing.Color.Orange;
            this.lblSlowInternet.Location = new System.Drawing.Point(463, 839);
            this.lblSlowInternet.Name = "lblSlowInternet";
            this.lblSlowInternet.Size = new System.Drawing.Size(465, 49);
            this.lblSlowInternet.TabIndex = 17;
            this.lblSlowInternet.Text = "Warning! Slow Internet Connection!";
            this.lblSlowInternet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblSlowInternet.Visible = false;
            // 
            // lblOperatorStatus
            // 
            this.lblOperatorStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblOperatorStatus.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblOperatorStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblOperatorStatus.Location = new System.Drawing.Point(960, 33);
            this.lblOperatorStatus.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblOperatorStatus.Name = "lblOperatorStatus";
            this.lblOperatorStatus.Size = new System.Drawing.Size(100, 37);
            this.lblOperatorStatus.TabIndex = 23;
            this.lblOperatorStatus.Text = "Status:";
            this.lblOperatorStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblSelectedLoad
            // 
            this.lblSelectedLoad.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblSelectedLoad.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblSelectedLoad.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblSelectedLoad.Location = new System.Drawing.Point(600, 35);
            this.lblSelectedLoad.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblSelectedLoad.Name = "lblSelectedLoad";
            this.lblSelectedLoad.Size = new System.Drawing.Size(250, 37);
            this.lblSelectedLoad.TabIndex = 23;
            this.lblSelectedLoad.Text = "Load: None";
            this.lblSelectedLoad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnBack
            // 
            this.btnBack.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBack.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnBack.Location = new System.Drawing.Point(32, 849);
            this.btnBack.Margin = new System.Windows.Forms.Padding(4);
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(119, 68);
            this.btnBack.TabIndex = 14;
            this.btnBack.Text = "Back";
            this.btnBack.UseSelectable = true;
            this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
            // 
            // txtNewSearch
            // 
            this.txtNewSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            // 
            // 
            // 
            this.txtNewSearch.CustomButton.Image = null;
            this.txtNewSearch.CustomButton.Location = new System.Drawing.Point(296, 1);
            this.txtNewSearch.CustomButton.Margin = new System.Windows.Forms.Padding(4);
            this.txtNewSearch.CustomButton.Name = "";
            this.txtNewSearch.CustomButton.Size = new System.Drawing.Size(35, 35);
            this.txtNewSearch.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.txtNewSearch.CustomButton.TabIndex = 1;
            this.txtNewSearch.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.txtNewSearch.CustomButton.UseSelectable = true;
            this.txtNewSearch.CustomButton.Visible = false;
            this.txtNewSearch.FontSize = MetroFramework.MetroTextBoxSize.Tall;
            this.txtNewSearch.FontWeight = MetroFramework.MetroTextBoxWeight.Bold;
            this.txtNewSearch.Lines = new string[0];
            this.txtNewSearch.Location = new System.Drawing.Point(853, 880);
            this.txtNewSearch.Margin = new System.Windows.Forms.Padding(4);
            this.txtNewSearch.MaxLength = 32767;
            this.txtNewSearch.Name = "txtNewSearch";
            this.txtNewSearch.PasswordChar = '\0';
            this.txtNewSearch.PromptText = "Enter Boat HIN#...";
            this.txtNewSearch.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.txtNewSearch.SelectedText = "";
            this.txtNewSearch.SelectionLength = 0;
            this.txtNewSearch.SelectionStart = 0;
            this.txtNewSearch.ShortcutsEnabled = true;
            this.txtNewSearch.Size = new System.Drawing.Size(332, 37);
            this.txtNewSearch.TabIndex = 15;
            this.txtNewSearch.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtNewSearch.UseSelectable = true;
            this.txtNewSearch.WaterMark = "Enter Boat HIN#...";
            this.txtNewSearch.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.txtNewSearch.WaterMarkFont = new System.Drawing.Font("Segoe UI", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtNewSearch.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtNewSearch_KeyUp);
            // 
            // lblNewSearch
            // 
            this.lblNewSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lblNewSearch.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblNewSearch.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblNewSearch.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblNewSearch.Location = new System.Drawing.Point(935, 839);
            this.lblNewSearch.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblNewSearch.Name = "lblNewSearch";
            this.lblNewSearch.Size = new System.Drawing.Size(163, 37);
            this.lblNewSearch.TabIndex = 16;
            this.lblNewSearch.Text = "New Search:";
            this.lblNewSearch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnNewSearch
            // 
            this.btnNewSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNewSearch.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnNewSearch.Location = new System.Drawing.Point(1213, 848);
            this.btnNewSearch.Margin = new System.Windows.Forms.Padding(4);
            this.btnNewSearch.Name = "btnNewSearch";
            this.btnNewSearch.Size = new System.Drawing.Size(120, 68);
            this.btnNewSearch.TabIndex = 17;
            this.btnNewSearch.Text = "Search";
            this.btnNewSearch.UseSelectable = true;
            this.btnNewSearch.Click += new System.EventHandler(this.btnNewSearch_Click);
            // 
            // btnLoadLoadList
            // 
            this.btnLoadLoadList.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLoadLoadList.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnLoadLoadList.Location = new System.Drawing.Point(1193, 849);
            this.btnLoadLoadList.Margin = new System.Windows.Forms.Padding(4);
            this.btnLoadLoadList.Name = "btnLoadLoadList";
            this.btnLoadLoadList.Size = new System.Drawing.Size(140, 68);
            this.btnLoadLoadList.TabIndex = 18;
            this.btnLoadLoadList.Text = "Refresh";
            this.btnLoadLoadList.UseSelectable = true;
            this.btnLoadLoadList.Visible = false;
            // 
            // btnCenterMap
            // 
            this.btnCenterMap.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCenterMap.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnCenterMap.Location = new System.Drawing.Point(276, 1031);
            this.btnCenterMap.Margin = new System.Windows.Forms.Padding(4);
            this.btnCenterMap.Name = "btnCenterMap";
            this.btnCenterMap.Size = new System.Drawing.Size(154, 68);
            this.btnCenterMap.TabIndex = 18;
            this.btnCenterMap.Text = "Center Map";
            this.btnCenterMap.UseSelectable = true;
            this.btnCenterMap.Click += new System.EventHandler(this.btnCenterMap_Click);
            // 
            // tmrRetryMapDownload
            // 
            this.tmrRetryMapDownload.Interval = 2000;
            // 
            // tmrRestartBoatMoveProcess
            // 
            this.tmrRestartBoatMoveProcess.Interval = 2000;
            this.tmrRestartBoatMoveProcess.Tick += new System.EventHandler(this.tmrRestartBoatMoveProcess_Tick);
            // 
            // btnShowAllMarkers
            // 
            this.btnShowAllMarkers.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnShowAllMarkers.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnShowAllMarkers.Location = new System.Drawing.Point(339, 849);
            this.btnShowAllMarkers.Margin = new System.Windows.Forms.Padding(4);
            this.btnShowAllMarkers.Name = "btnShowAllMarkers";
            this.btnShowAllMarkers.Size = new System.Drawing.Size(204, 68);
            this.btnShowAllMarkers.TabIndex = 21;
            this.btnShowAllMarkers.Text = "Show All Markers";
            this.btnShowAllMarkers.UseSelectable = true;
            this.btnShowAllMarkers.Click += new System.EventHandler(this.btnShowAllMarkers_Click);
            // 
            // btnRefreshMap
            // 
            this.btnRefreshMap.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnRefreshMap.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnRefreshMap.Location = new System.Drawing.Point(551, 848);
            this.btnRefreshMap.Margin = new System.Windows.Forms.Padding(4);
            this.btnRefreshMap.Name = "btnRefreshMap";
            this.btnRefreshMap.Size = new System.Drawing.Size(154, 68);
            this.btnRefreshMap.TabIndex = 22;
            this.btnRefreshMap.Text = "Reload Map";
            this.btnRefreshMap.UseSelectable = true;
            this.btnRefreshMap.Click += new System.EventHandler(this.btnRefreshMap_Click);
            // 
            // lblOperatorCoreStatus
            // 
            this.lblOperatorCoreStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
            this.lblOperatorCoreStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblOperatorCoreStatus.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblOperatorCoreStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblOperatorCoreStatus.Location = new System.Drawing.Point(1175, 30);
            this.lblOperatorCoreStatus.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblOperatorCoreStatus.Name = "lblOperatorCoreStatus";
            this.lblOperatorCoreStatus.Size = new System.Drawing.Size(73, 42);
            this.lblOperatorCoreStatus.TabIndex = 23;
            this.lblOperatorCoreStatus.Text = "Core";
            this.lblOperatorCoreStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblOperatorInternetStatus
            // 
            this.lblOperatorInternetStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
            this.lblOperatorInternetStatus.BackgroundImageAlignment = MetroFramework.Drawing.MetroBackgroundImageAlignment.TileCenter;
            this.lblOperatorInternetStatus.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblOperatorInternetStatus.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblOperatorInternetStatus.Location = new System.Drawing.Point(1060, 30);
            this.lblOperatorInternetStatus.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblOperatorInternetStatus.Name = "lblOperatorInternetStatus";
            this.lblOperatorInternetStatus.Size = new System.Drawing.Size(110, 42);
            this.lblOperatorInternetStatus.TabIndex = 23;
            this.lblOperatorInternetStatus.Text = "Internet";
            this.lblOperatorInternetStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnOnScreenKeyboardHINSearch
            // 
            this.btnOnScreenKeyboardHINSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOnScreenKeyboardHINSearch.FocusControl = null;
            this.btnOnScreenKeyboardHINSearch.Location = new System.Drawing.Point(762, 849);
            this.btnOnScreenKeyboardHINSearch.Margin = new System.Windows.Forms.Padding(5);
            this.btnOnScreenKeyboardHINSearch.Name = "btnOnScreenKeyboardHINSearch";
            this.btnOnScreenKeyboardHINSearch.Size = new System.Drawing.Size(83, 68);
            this.btnOnScreenKeyboardHINSearch.TabIndex = 20;
            this.btnOnScreenKeyboardHINSearch.UseSelectable = true;
            this.btnOnScreenKeyboardHINSearch.Click += new System.EventHandler(this.btnOnScreenKeyboardHINSearch_Click);
            // 
            // tmrReadIndicatorReset
            // 
            this.tmrReadIndicatorReset.Interval = 1000;
            this.tmrReadIndicatorReset.Tick += new System.EventHandler(this.tmrReadIndicatorReset_Tick);
            // 
            // OperatorInterfaceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1365, 945);
            this.Controls.Add(this.lblSlowInternet);
            this.Controls.Add(this.lblOperatorStatus);
            this.Controls.Add(this.lblSelectedLoad);
            this.Controls.Add(this.lblOperatorCoreStatus);
            this.Controls.Add(this.lblOperatorInternetStatus);
            this.Controls.Add(this.btnRefreshMap);
            this.Controls.Add(this.btnShowAllMarkers);
            this.Controls.Add(this.btnOnScreenKeyboardHINSearch);
            this.Controls.Add(this.btnCenterMap);
            this.Controls.Add(this.btnNewSearch);
            this.Controls.Add(this.lblNewSearch);
            this.Controls.Add(this.txtNewSearch);
            this.Controls.Add(this.btnBack);
            this.Controls.Add(this.mainPanel);
            this.Controls.Add(this.btnLoadLoadList);
            this.DisplayHeader = false;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximumSize = new System.Drawing.Size(1365, 945);
            this.Name = "OperatorInterfaceForm";
            this.Padding = new System.Windows.Forms.Padding(27, 37, 27, 25);
            this.Resizable = false;
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OperatorInterface_FormClosing);
            this.Load += new System.EventHandler(this.OperatorInterface_Load);
            this.VisibleChanged += new System.EventHandler(this.OperatorInterface_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.metroStyleManager)).EndInit();
            this.mainPanel.ResumeLayout(false);
            this.tabControlMain.ResumeLayout(false);
            this.tabPageBoatTracker.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.imgReadIndicator)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridBoats)).EndInit();
            this.tabPageLoadList.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridLoadList)).EndInit();
            this.tabPagePDFViewer.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.Timer tmrStartup;
        private MetroFramework.Components.MetroStyleManager metroStyleManager;
        private MetroFramework.Controls.MetroPanel mainPanel;
        private MetroFramework.Controls.MetroButton btnBack;
        private MetroFramework.Controls.MetroTabControl tabControlMain;
        private MetroFramework.Controls.MetroTabPage tabPageBoatTracker;
        private MetroFramework.Controls.MetroTabPage tabPagePDFViewer;
        private MetroFramework.Controls.MetroTabPage tabPageLoadList;
        private MetroFramework.Controls.MetroGrid gridLoadList;
        private CefSharp.WinForms.ChromiumWebBrowser webBrowser2;
        private MetroFramework.Controls.MetroGrid gridBoats;
        private MetroFramework.Controls.MetroTextBox txtNewSearch;
        private MetroFramework.Controls.MetroLabel lblNewSearch;
        private MetroFramework.Controls.MetroButton btnNewSearch;
        private MetroFramework.Controls.MetroLabel lblLoadList;
        private MetroFramework.Controls.MetroButton btnLoadLoadList;
        private MetroFramework.Controls.MetroButton btnCenterMap;
        private CefSharp.WinForms.ChromiumWebBrowser webBrowser;
        private System.Windows.Forms.Timer tmrRetryMapDownload;
        private ZalraRex.OnScreenKeyboardButton btnOnScreenKeyboardHINSearch;
        private MetroFramework.Controls.MetroLabel lblProcessStatus;
        private System.Windows.Forms.Timer tmrRestartBoatMoveProcess;
        private MetroFramework.Controls.MetroButton btnShowAllMarkers;
        private MetroFramework.Controls.MetroButton btnRefreshMap;
        private System.Windows.Forms.Label lblErrorPDF;
        private System.Windows.Forms.Label lblErrorLoads;
        private System.Windows.Forms.DataGridViewLinkColumn columnBoatsHIN;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnBoatsDealer;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnBoatsModel;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnBoatsBoatType;
        private System.Windows.Forms.DataGridViewCheckBoxColumn columnBoatsMarkerVisible;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnBoatsStatus;
        private System.Windows.Forms.DataGridViewButtonColumn columnBoatsSelect;
        private System.Windows.Forms.DataGridViewButtonColumn columnLoadAsset;
        private System.Windows.Forms.DataGridViewButtonColumn columnRemoveMarker;
        private Forms.FlashingMetroLabel lblOperatorCoreStatus;
        private Forms.FlashingMetroLabel lblOperatorInternetStatus;
        private MetroFramework.Controls.MetroLabel lblOperatorStatus;
        public MetroFramework.Controls.MetroLabel lblSelectedLoad;
        private System.Windows.Forms.DataGridViewLinkColumn columnLoadListLoad;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnLoadListDealer;
        private System.Windows.Forms.DataGridViewTextBoxColumn PDF;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnLoadListStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn columnLoadListCompletedDate;
        public System.Windows.Forms.Label lblSlowInternet;
        private System.Windows.Forms.PictureBox imgReadIndicator;
        private System.Windows.Forms.Timer tmrReadIndicatorReset;
    }
}
