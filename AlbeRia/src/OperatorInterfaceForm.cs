/*
 * Drives the operator screen: it turns events from the boat tracker state machine, RFID reader,
 * location controller, map controller, internet monitor and core callbacks into map markers, grid
 * rows and status labels. Most handlers re-post themselves with BeginInvoke when raised off the UI
 * thread, so controls are only touched on the UI thread. Tag acquired and lost handlers look up
 * the asset by HIN or VIN and, under _currentAssetLock, set or clear _currentAsset and move its
 * ship status between ready and picked-up. Each time the form becomes visible, tmrStartup fires
 * once; it starts the boat-move action if the reader is connected, starts the map download if
 * internet is up, then sets _started. When the state machine completes, controls are re-enabled
 * and the move process is restarted by a two-second timer, unless the stop reason was the back
 * button. FormClosing detaches the handlers the constructor attached and shuts down both grid
 * managers.
 */
using ZalraRex;
using static RenleTro.ZalreRo.RFID.LLRPControl;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using LocationControllerDriver;
using static AlbeRia.InternetConnectivityMonitor;
using RenleTro.Zalrero.Core;
using RenroVo.Zalrero.TagStructure;
using RenroVo.Zalrero.TagStructure.NApex;
using RenleTro.Zalrero.Core.Shipping;
using System.Linq;
using AlbeRia.Forms;

namespace AlbeRia
{
    public partial class OperatorInterfaceForm : MetroFramework.Forms.MetroForm
    {
        public  static List<ShippingMstr> shipMstrList;
        /// <summary>
        /// Static load selection shared with other code. When it is null, AddBoatToGrid keeps the
        /// grid as a rolling list of recent boats capped at MAX_BOATS. When it has entries, Reload
        /// Map reloads the assets of the first entry's ShipGroup instead of downloading the map
        /// page again.
        /// </summary>
        public static List<ShippingDtl> selectedShipList;
        /// <summary>
        /// Static, so it holds whatever the most recent two-argument constructor stored. Every
        /// handler here reaches the reader, the monitors and the controllers through it.
        /// </summary>
        public static IOContainer _ioContainer;
        MainForm _mainForm;

        /// <summary>
        /// Asset whose tag the tracker most recently acquired. The tag handlers set it, tag loss
        /// and location loss clear it, and LocationController_LocationAcquired moves its marker
        /// along with each new fix.
        /// </summary>
        Asset _currentAsset;
        /// <summary>
        /// Every read and write of _currentAsset in this form is made while holding this object,
        /// because the location handlers are not marshaled to the UI thread while the tag handlers
        /// are.
        /// </summary>
        object _currentAssetLock;

        StateMachineBoatTracker _boatTrackerSM;

        GoogleMapsHelper.GoogleDynamicMapAPIController _mapController;
        CoreDatabaseControl _databaseController;

        /// <summary>
        /// Owns the load list grid; it receives the grid, its refresh button, its heading and error
        /// labels, and the index of the link column.
        /// </summary>
        LoadListGridManager _loadListManager;
        /// <summary>
        /// Owns the boat grid and the ship details behind it; the column indexes let it find the
        /// status, marker, HIN, hide, load, select and type cells.
        /// </summary>
        BoatGridManager _boatGridManager;
        /// <summary>
        /// False until the first tmrStartup tick. RFID reconnects restart the move process only
        /// once it is true, so a reconnect during the first second is left to that tick.
        /// </summary>
        bool _started;
        /// <summary>
        /// FIFO of assets added while no load is selected, in the order they were added, so the
        /// oldest can be evicted first.
        /// </summary>
        Queue<Asset> _recentBoats = new Queue<Asset>();
        /// <summary>
        /// Cap for _recentBoats. For example, adding a sixth boat makes the count 6, which exceeds
        /// 5, so the first boat added loses its marker and its grid row.
        /// </summary>
        const int MAX_BOATS = 5;

        /// <summary>
        /// Wraps _boatTrackerSM.MoveBoat. The form starts it with Start and resets it with
        /// ClearCompleted and SetCompleted rather than calling MoveBoat directly.
        /// </summary>
        InterlockedAction<object> _boatMovingAction;
        /// <summary>
        /// Wraps DownloadMap. Its completed flag is set from the download result and read by the
        /// location handler to decide whether to fit the map around the you-are-here marker.
        /// </summary>
        InterlockedAction<object> _downloadMapAction;

        /// <summary>
        /// Stop reason passed by StopMoveBoat. When the completion event carries this exact
        /// description, the form hides instead of arming the restart timer.
        /// </summary>
        private const string BACK_BUTTON_STOP_REASON = "Back Button";

        /// <summary>
        /// Builds the controls only. No managers, controllers, lock or subscriptions are set up, so
        /// the handlers wired by InitializeComponent depend on fields this constructor leaves
        /// unset.
        /// </summary>
        public OperatorInterfaceForm()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Wires the form to the shared IO container. The order matters: the lock and both grid
        /// managers are created before any event subscription can deliver a call that uses them.
        /// </summary>
        public OperatorInterfaceForm(IOContainer ioSystem, MainForm mainForm)
        {
            InitializeComponent();
            // A fixed single border with an Aero shadow, applied after InitializeComponent so it
            // overrides the designer settings.
            BorderStyle = MetroFramework.Forms.MetroFormBorderStyle.FixedSingle;
            ShadowType = MetroFramework.Forms.MetroFormShadowType.AeroShadow;

            // Created first because the tag and location handlers subscribed below lock on it as
            // soon as they fire.
            _currentAssetLock = new object();
            _loadListManager = new LoadListGridManager(this, gridLoadList, ioSystem.DatabaseControl, btnLoadLoadList, lblLoadList, columnLoadListLoad.Index,lblErrorLoads,lblSlowInternet);
            // Column indexes are taken from the designer columns, so reordering grid columns in
            // the designer keeps the manager pointed at the right cells.
            _boatGridManager = new BoatGridManager(this, gridBoats, ioSystem.DatabaseControl, columnBoatsStatus.Index, columnBoatsMarkerVisible.Index, columnBoatsHIN.Index, columnRemoveMarker.Index,columnLoadAsset.Index,columnBoatsSelect.Index,columnBoatsBoatType.Index);
         
            _ioContainer = ioSystem;
            _mainForm = mainForm;
             _boatTrackerSM = ioSystem.BoatTracker;
            // Each handler is removed before it is added, so it stays attached only once even if
            // it was already on the list; removing a handler that is not attached does nothing.
            _boatTrackerSM.StateMachineCompleteEvent -= _boatTrackerSM_StateMachineCompleteEvent;
            _boatTrackerSM.StateMachineStatusEvent -= _boatTrackerSM_StateMachineStatusEvent;
            _boatTrackerSM.StateMachineStatusIndicatorEvent -= _boatTrackerSM_StateMachineStatusIndicatorEvent;
            _boatTrackerSM.TagAcquiredEvent -= _boatTrackerSM_TagAcquiredEvent;
            _boatTrackerSM.TagLostEvent -= _boatTrackerSM_TagLostEvent;
            _boatTrackerSM.StateMachineCompleteEvent += _boatTrackerSM_StateMachineCompleteEvent;
            _boatTrackerSM.StateMachineStatusEvent += _boatTrackerSM_StateMachineStatusEvent;
            _boatTrackerSM.StateMachineStatusIndicatorEvent += _boatTrackerSM_StateMachineStatusIndicatorEvent;
            _boatTrackerSM.TagAcquiredEvent += _boatTrackerSM_TagAcquiredEvent;
            _boatTrackerSM.TagLostEvent += _boatTrackerSM_TagLostEvent;

            // The lambda reads the field, so it calls MoveBoat on whatever _boatTrackerSM holds
            // when the action runs.
            _boatMovingAction = new InterlockedAction<object>(o => { _boatTrackerSM.MoveBoat(); });

            _ioContainer = ioSystem;
            _mapController = _ioContainer.MapAPIController;
            // Binds the map controller to the tracker tab's browser; the marker, center and
            // download calls made later all render into that control.
            _mapController.Init(webBrowser);
            _mapController.MapDownloadCompleteEvent -= _mapController_MapDownloadCompleteEvent;
            _mapController.MapDownloadCompleteEvent += _mapController_MapDownloadCompleteEvent;

            _downloadMapAction = new InterlockedAction<object>(o => { this.DownloadMap(); });

            _databaseController = ioSystem.DatabaseControl;

            _ioContainer.RFIDReader.ConnectionStatusChanged -= RFIDReader_ConnectionStatusChanged;
            _ioContainer.RFIDReader.ConnectionStatusChanged += RFIDReader_ConnectionStatusChanged;

            _ioContainer.LocationController.LocationAcquired -= LocationController_LocationAcquired;
            _ioContainer.LocationController.LocationLost -= LocationController_LocationLost;
            _ioContainer.LocationController.LocationAcquired += LocationController_LocationAcquired;
            _ioContainer.LocationController.LocationLost += LocationController_LocationLost;

            webBrowser.ConsoleMessage -= webBrowser_ConsoleMessage;
            _mapController.JavascriptExecutedEvent -= _mapController_JavascriptExecutedEvent;
            webBrowser.ConsoleMessage += webBrowser_ConsoleMessage;
            _mapController.JavascriptExecutedEvent += _mapController_JavascriptExecutedEvent;

            _ioContainer.InternetMonitor.InternetAccessAcquired -= InternetMonitor_InternetAccessAcquired;
            _ioContainer.InternetMonitor.InternetAccessLost -= InternetMonitor_InternetAccessLost;
            _ioContainer.InternetMonitor.InternetAccessAcquired += InternetMonitor_InternetAccessAcquired;
            _ioContainer.InternetMonitor.InternetAccessLost += InternetMonitor_InternetAccessLost;

            // Starts the internet label from the monitor's current state, because the acquired and
            // lost events only report later changes.
            if (_ioContainer.InternetMonitor.IsInternetConnected)
            {
                lblOperatorInternetStatus.BackColor = Color.Green;
                lblOperatorInternetStatus.FlashState = FlashingMetroLabel.LabelFlashState.Solid;
            }
            else
            {
                lblOperatorInternetStatus.BackColor = Color.Red;
                lblOperatorInternetStatus.FlashState = FlashingMetroLabel.LabelFlashState.Flashing;
            }
            // Core starts red and flashing until UpdateCoreStatusLabel(true) reports a connection.
            // The load list and internet handlers read this color to decide whether core is up.
            lblOperatorCoreStatus.BackColor = Color.Red;
            lblOperatorCoreStatus.FlashState = FlashingMetroLabel.LabelFlashState.Flashing;

            // Static events on CoreCallbackHandler. They are added without a prior removal and are
            // removed in OperatorInterface_FormClosing.
            CoreCallbackHandler.LoadStatusChangedEvent += CoreCallbackHandler_LoadStatusChangedEvent;
            CoreCallbackHandler.RFIDTagReadEvent += CoreCallbackHandler_RFIDTagReadEvent;
            // The retry timer's tick is wired here rather than by the designer; the timer stays
            // disabled until a failed download's Retry answer enables it.
            tmrRetryMapDownload.Tick += tmrRetryMapDownload_Tick;

            tabControlMain.SelectedIndex = 0;
            // A CefSharp setting that keeps the browser instance alive when the control's window
            // handle is destroyed, so the map page survives handle changes.
            webBrowser.ParkControlOnHandleDestroyed = true;

            // Saves the designer background color in Tag so that StatusIndicator.Colors.Original
            // can restore it; OnStatusIndicatorUpdateEvent casts Tag back to Color.
            lblProcessStatus.Tag = lblProcessStatus.BackColor;
            lblProcessStatus.Text = "IDLE";
        }

        /// <summary>
        /// On loss of position fix, stops tying any asset to the reader and redraws the
        /// you-are-here marker. PlaceMyMarker then uses the question-mark icon whenever
        /// LocationValid is false.
        /// </summary>
        private void LocationController_LocationLost(object sender, LocationControllerDriver.LocationLostEventArgs args)
        {
            lock (_currentAssetLock)
            {
                _currentAsset = null;
            }
            PlaceMyMarker();
        }
        /// <summary>
        /// Runs on the location controller's thread. It redraws the you-are-here marker and, if an
        /// asset is current, moves that asset's marker to the same coordinates and refreshes its
        /// grid row.
        /// </summary>
        private void LocationController_LocationAcquired(object sender, LocationControllerDriver.LocationAcquiredEventArgs args)
        {
            try
            {
                // The marker is drawn with fit-to-markers on the first fix, and also on every fix
                // while the map download has not succeeded; after a successful download, later
                // fixes only redraw it.
                if (args.firstAcquisition || !_downloadMapAction.IsCompleted)
                {
                    PlaceMyMarker(true);
                }
                else
                {
                    PlaceMyMarker();
                }

                string selectedPinName = AppConfigManager.Configuration.GoogleMapsYouAreHereMarkerName;
                double selectedPinLatitude = args.location.latitude;
                double selectedPinLongitude = args.location.longitude;
                // Only the first fix recenters the map; later fixes leave the current view as it
                // is.
                if (args.firstAcquisition)
                {
                    SetMapCenter((float)selectedPinLatitude, (float)selectedPinLongitude);
                }
                // Reads _currentAsset under the same lock that the tag handlers use to set and
                // clear it.
                lock (_currentAssetLock)
                {
                    if (_currentAsset != null)
                    {
                        selectedPinName = _currentAsset.AssetId;
                        selectedPinLatitude = args.location.latitude;
                        selectedPinLongitude = args.location.longitude;
                        // The asset marker is keyed by AssetId, matching the name PlaceBoatMarker
                        // gives it.
                        _mapController.SetMarkerLocation(selectedPinName, (float)selectedPinLatitude, (float)selectedPinLongitude);
                        UpdateAsset(_currentAsset);
                    }
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in LocationController_LocationAcquired: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Marshals to the UI thread, then restarts the move process when the reader reconnects.
        /// Before _started is set, tmrStartup_Tick makes that decision instead.
        /// </summary>
        private void RFIDReader_ConnectionStatusChanged(bool IsConnected)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { RFIDReader_ConnectionStatusChanged(IsConnected); }));
            }
            else
            {
                try//Prevent error that occurs when the application is closed while the RFID Reader is disconnected.
                {
                    if ((IsConnected == true) && (_started == true))
                    {
                        StartMoveBoat();
                    }
                }
                catch (InvalidOperationException)
                { }

            }
        }

        void webBrowser_ConsoleMessage(object sender, CefSharp.ConsoleMessageEventArgs e)
        {
        }
        /// <summary>
        /// Handles the end of a map download. On success it rebuilds the markers; on failure it
        /// tells a visible operator why and, if internet is up, offers a retry.
        /// </summary>
        void _mapController_MapDownloadCompleteEvent(object sender, GoogleMapsHelper.MapDownloadCompleteEventArgs args)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { _mapController_MapDownloadCompleteEvent(sender, args); }));
            }
            else
            {
                try
                {
                    // Marks the download action done only on success;
                    // LocationController_LocationAcquired reads this flag.
                    _downloadMapAction.SetCompleted(!args.error);
                    if (args.error)
                    {
                        string msg = "Failed to download map : " + args.errorString + ".";
                        DialogResult result;
                        MessageBoxButtons buttonoptions = MessageBoxButtons.OK;
                        // The message and buttons depend on connectivity. When offline, only OK is
                        // offered, and InternetMonitor_InternetAccessAcquired starts a new
                        // download if internet returns while the tracker tab is shown.
                        if (!_ioContainer.InternetMonitor.IsInternetConnected)
                        {
                            msg += "Internet is disconnected. When internet is connected, map download will automatically retry.";
                            buttonoptions = MessageBoxButtons.OK;
                        }
                        else
                        {
                            msg += "Internet is connected. Retry download?";
                            buttonoptions = MessageBoxButtons.RetryCancel;
                        }
                        // A hidden form shows no dialog, so its retry timer is never enabled from
                        // here.
                        if (this.Visible == true)
                        {
                            result = MetroFramework.MetroMessageBox.Show(this, msg, "Map Download Failure", buttonoptions, MessageBoxIcon.Error);
                            if (result == DialogResult.Retry)
                            {
                                // The retry runs two seconds later through
                                // tmrRetryMapDownload_Tick, which disables the timer and starts
                                // the download action again.
                                tmrRetryMapDownload.Enabled = true;
                            }
                        }
                    }
                    else
                    {
                        // All markers are removed before the you-are-here marker is placed, so
                        // after a download it is the only marker; boat markers are not redrawn
                        // here. The map is then fitted around what remains.
                        _mapController.RemoveAllMarkers();

                        PlaceMyMarker();

                        EnsureAllMapMarkersVisible();
                    }
                }
                catch (Exception er)
                {
                    TraceEntry trace = new TraceEntry("Unexpected exception in _mapController_MapDownloadCompleteEvent: " + er.Message, TraceLevel.Error, "System");
                }
            }
        }

        /// <summary>
        /// Extracts the HIN or VIN from a tag.
        /// </summary>
        string GetTagAssetID(NApexTag tag)
        {
            // Tag type decides the key. A Zalrero128 tag gives its HIN and a ZalreroTrl128 tag
            // gives its VIN; any other tag gives an empty string, which callers still pass to the
            // database lookup.
            if (tag is Zalrero128)
            {
                return ((Zalrero128)tag).HIN;
            }
            else if (tag is ZalreroTrl128)
            {
                return ((ZalreroTrl128)tag).VIN;
            }
            else
            {
                return "";
            }

        }

        /// <summary>
        /// A Tag Was Acquired by the boat tracker statemachine by the RFID reader.
        /// AcquireTag State
        /// If the tag HIN or VIN matched an asset on the current selected load
        /// 1.  Place its marker location on the map.
        /// 2.  Update the asset to the grid.
        /// Else if the tag was a new asset thats not on the current load
        /// 3.  Place its marker on the map
        /// 4.  Add to the grid.
        /// </summary>
        void _boatTrackerSM_TagAcquiredEvent(object sender, TagAcquiredEventArgs args)
        {
            // Marshals to the UI thread, looks the tag's asset up synchronously while holding the
            // lock, and then either updates the matching grid row or adds the asset as a new row
            // and marker.
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { _boatTrackerSM_TagAcquiredEvent(sender, args); }));
            }
            else
            {
                try
                {
                    lock (_currentAssetLock)
                    {                        
                        string AssetID = GetTagAssetID(args.tag);
                        // A blocking database call made on the UI thread while holding
                        // _currentAssetLock, so location callbacks wait for it to finish.
                        CoreDatabaseControl.BoatInformationLoadCompleteEventArgs dbArgs = _databaseController.loadAssetInformation(AssetID);
                        // _currentAsset is replaced only on a successful lookup; after a failed
                        // lookup, the asset already in _currentAsset (if any) is what the code
                        // below processes.
                        if (dbArgs.error == false && dbArgs.boatInformation.IsError == false)
                        {
                            _currentAsset = dbArgs.boatInformation;
                        }
                        if (_currentAsset == null)
                        {
                            return;
                        }
                        // The asset is already listed, either on the selected load or added
                        // earlier, so the code moves its marker and refreshes its row instead of
                        // adding a duplicate.
                        if (_boatGridManager.AssetExistsInList(_currentAsset.AssetId) == true)
                        {
                            TraceEntry trace = new TraceEntry("Asset: " + _currentAsset.AssetId + " picked up for currently selected load", TraceLevel.Info, "System");
                            string oldMarkerName = _currentAsset.AssetId;
                            double latitude = args.location.latitude;
                            double longitude = args.location.longitude;
                            SetMarkerLocation(oldMarkerName, (float)latitude, (float)longitude);
                            UpdateAsset(_currentAsset);
                            ShippingDtl shipDtl = _boatGridManager.findShipDetailByAsset(_currentAsset);
                            if (shipDtl != null)
                            {
                                // Only a detail in the configured ready status is advanced. For
                                // example, ready becomes picked-up and the row is selected, while
                                // a detail already picked-up or loaded is left as it is.
                                if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusReady)
                                {
                                    _boatGridManager.SetSelectedAsset(_currentAsset.AssetId, true);
                                    _boatGridManager.UpdateShipDetailAssetShipStatus(_currentAsset, AppConfigManager.Configuration.LoadStatusPickedUp, shipDtl, "");
                                    _currentAsset.LoadStatus = AppConfigManager.Configuration.LoadStatusPickedUp;
                                }
                            }
                        }
                        else
                        {
                            // The reader's position is copied into the asset because
                            // PlaceBoatMarker reads the asset's own Latitude and Longitude.
                            _currentAsset.Latitude = (decimal)args.location.latitude;
                            _currentAsset.Longitude = (decimal)args.location.longitude;
                            PlaceBoatMarker(_currentAsset, "");
                            AddBoatToGrid(_currentAsset);
                        }
                    }
                }
                catch (Exception er)
                {
                    TraceEntry trace = new TraceEntry("Unexpected exception in _assetTrackerSM_TagAcquiredEvent: " + er.Message, TraceLevel.Error, "System");
                }
                // Runs after both the success path and the catch block. Back and the other two
                // tabs stay disabled until _boatTrackerSM_StateMachineCompleteEvent enables them,
                // and tabControlMain_Selecting cancels any attempt to select a disabled tab.
                btnBack.Enabled = false;
                tabPageLoadList.Enabled = false;
                tabPagePDFViewer.Enabled = false;

            }
        }
        /// <summary>
        /// A Tag Was Lost by the boat tracker statemachine by the RFID reader.
        /// LostTag State
        /// If the tag HIN or VIN matched the current asset
        /// 1.  Place its marker location on the map.
        /// 2.  Update the asset to the grid.
        /// </summary>
        void _boatTrackerSM_TagLostEvent(object sender, TagLostEventArgs args)
        {

            // Marshals to the UI thread, then, while holding the lock, detaches the asset from the
            // reader, leaves its marker at the loss position and reverts its ship status unless it
            // is loaded.
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { _boatTrackerSM_TagLostEvent(sender, args); }));
            }
            else
            {
                try
                {
                    lock (_currentAssetLock)
                    {
                        string AssetID = GetTagAssetID(args.tag);
                        CoreDatabaseControl.BoatInformationLoadCompleteEventArgs dbArgs = _databaseController.loadAssetInformation(AssetID);
                        // A missing reply or asset leaves _currentAsset unchanged and only logs a
                        // warning.
                        if (dbArgs == null || dbArgs.boatInformation == null)
                        {
                            TraceEntry trace2 = new TraceEntry("Tag lost but reply or boat information was null for id: " + AssetID, TraceLevel.Warning, "System");
                            return;
                        }

                        if (dbArgs.error == false && dbArgs.boatInformation.IsError == false)
                        {
                            _currentAsset = dbArgs.boatInformation;
                        }
                        if (_currentAsset == null)
                        {
                            TraceEntry trace2 = new TraceEntry("Tag lost but current asset was null for id: "+ AssetID, TraceLevel.Warning, "System");
                            return;   // HACK :  Sometimes the cues button loads the asset but we are detecting a tag before it returns.  This is a hack to get around that,  but we may be missing a tag if we miss detecting it entirely.
                        }

                        // After a successful lookup, _currentAsset was just set to the returned
                        // asset, so the ids match; after a failed lookup, this compares the
                        // earlier asset with the returned one.
                        if (_currentAsset.AssetId == dbArgs.boatInformation.AssetId)
                        {
                            // Keeps a reference because _currentAsset is cleared before the row
                            // and status are updated; clearing it stops the location handler from
                            // moving this marker further.
                            Asset assetPtr = _currentAsset;
                            string oldMarkerName = _currentAsset.AssetId;
                            // With no location in the event, the marker is placed at latitude 0,
                            // longitude 0.
                            double latitude = args.location?.latitude ?? 0;
                            double longitude = args.location?.longitude ?? 0;
                            _mapController.SetMarkerLocation(oldMarkerName, (float)latitude, (float)longitude);
                            _currentAsset = null;
                            UpdateAsset(assetPtr);
                            ShippingDtl shipDtl = _boatGridManager.findShipDetailByAsset(assetPtr);
                            if (shipDtl != null)
                            {
                                // Any status other than loaded falls back to ready and the grid
                                // selection is cleared. For example, picked-up becomes ready
                                // again, while loaded is kept.
                                if (shipDtl.AssetShipStatus != AppConfigManager.Configuration.LoadStatusLoaded)
                                {
                                    _boatGridManager.SetSelectedAsset("", false);
                                    _boatGridManager.UpdateShipDetailAssetShipStatus(assetPtr, AppConfigManager.Configuration.LoadStatusReady, shipDtl, "");
                                    assetPtr.LoadStatus = AppConfigManager.Configuration.LoadStatusReady;
                                }
                            }
                        }
                    }
                }
                catch (Exception er)
                {
                    TraceEntry trace = new TraceEntry("Unexpected exception in _boatTrackerSM_TagLostEvent: " + er.Message, TraceLevel.Error, "System");
                }
            }
        }
        /// <summary>
        /// When the state machine updates its status indicator.
        /// </summary>
        void _boatTrackerSM_StateMachineStatusIndicatorEvent(StatusIndicatorUpdateEventArgs e)
        {
            // Forwards the state machine's indicator updates to the status bar and read indicator
            // on the UI thread.
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { _boatTrackerSM_StateMachineStatusIndicatorEvent(e); }));
            }
            else
            {
                OnStatusIndicatorUpdateEvent(e);
            }
        }

        /// <summary>
        /// Only re-posts itself to the UI thread; once there, it does nothing.
        /// </summary>
        void _boatTrackerSM_StateMachineStatusEvent(IEventArgs e)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { _boatTrackerSM_StateMachineStatusEvent(e); }));
            }
        }
        /// <summary>
        /// Called when a move run ends, whether by error, by completion or by a stop reason.
        /// </summary>
        void _boatTrackerSM_StateMachineCompleteEvent(IEventArgs e)
        {
            // Runs on the raising thread before marshaling and again when the call is re-posted to
            // the UI thread.
            _boatMovingAction.ClearCompleted();  // The action is tracking interlocked whether the controller is running
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { _boatTrackerSM_StateMachineCompleteEvent(e); }));
            }
            else
            {
                // An error shows the state machine's own description on red; otherwise a fixed
                // completion text is shown on green.
                if (e.IsError)
                {
                    OnStatusIndicatorUpdateEvent(new StatusIndicatorUpdateEventArgs(e.Description, "", ZalraRex.StatusIndicator.Colors.Red));
                }
                else
                {
                    OnStatusIndicatorUpdateEvent(new StatusIndicatorUpdateEventArgs("Move Asset Complete", "", ZalraRex.StatusIndicator.Colors.Green));
                }

                // Undoes the lock-out set when a tag was acquired.
                btnBack.Enabled = true;
                tabPageLoadList.Enabled = true;
                tabPagePDFViewer.Enabled = true;

                EnableActionButtons();
                // The back-button stop reason hides the form; any other ending arms the two-second
                // restart timer, so tracking resumes by itself.
                if (e.Description == BACK_BUTTON_STOP_REASON) // Not sure we need to do this anymore
                {
                    Hide();
                }
                else
                {
                    tmrRestartBoatMoveProcess.Enabled = true;
                }
            }
        }
        /// <summary>
        /// Disabled first so the timer fires only once per arming, then resets the action before
        /// starting the move again.
        /// </summary>
        private void tmrRestartBoatMoveProcess_Tick(object sender, EventArgs e)
        {
            tmrRestartBoatMoveProcess.Enabled = false;
            _boatMovingAction.ClearCompleted();
            StartMoveBoat();
        }
        /// <summary>
        /// Adjusts the bottom controls for the newly selected tab and checks internet and core
        /// state for the tab that needs them.
        /// </summary>
        void tabControlMain_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The slow-internet warning is cleared on every tab change.
            lblSlowInternet.Visible = false;
            if (tabControlMain.SelectedTab == tabPageBoatTracker)
            {
                TraceEntry trace = new TraceEntry("Switched To Boat Tracker Tab", TraceLevel.Info, "System");
                ShowSearchControls();
                btnLoadLoadList.Visible = false;
                // Returning to the tracker tab restarts the move process whenever the reader is
                // connected.
                if (_ioContainer.RFIDReader.IsConnected == true)
                {
                    StartMoveBoat();
                }
                if (_ioContainer.InternetMonitor.IsInternetConnected == true)
                {
                    btnRefreshMap.Visible = true;
                }
                else
                {
                    btnLoadLoadList.Visible = false;
                    btnRefreshMap.Visible = false;
                }
            }
            else if (tabControlMain.SelectedTab == tabPageLoadList)
            {
                TraceEntry trace = new TraceEntry("Switched To Load List Tab", TraceLevel.Info, "System");
                HideSearchControls();
                btnLoadLoadList.Visible = true;
                btnRefreshMap.Visible = false;
                if (_ioContainer.InternetMonitor.IsInternetConnected)     
                {
                    // Core state is read from the label color; green is set only by
                    // UpdateCoreStatusLabel(true).
                    if (lblOperatorCoreStatus.BackColor == Color.Green)     
                    {
                        setLoadListError(false, "");
                    }
                    else
                    {
                        setLoadListError(true, "No Core Connection\nUnable to View Loads");
                    }
                }
                else
                {
                    // With no internet, the load list is emptied and replaced by the error label.
                    _loadListManager.Clear();
                    setLoadListError(true, "No Internet Connection\nUnable to View Loads");
                    btnRefreshMap.Visible = false;
                }
            }
            else if (tabControlMain.SelectedTab == tabPagePDFViewer)
            {
                TraceEntry trace = new TraceEntry("Switched To PDF Viewer Tab", TraceLevel.Info, "System");
                // The PDF error is only raised here when offline; when online, the tab keeps
                // whatever the browser or error label last showed.
                if (!(_ioContainer.InternetMonitor.IsInternetConnected))
                {
                    setPDFError(true, "No Internet Connection Unable to Display PDF");
                }
                btnLoadLoadList.Visible = false;
                HideSearchControls();
            }
        }

        /// <summary>
        /// OnStatusIndicatorUpdateEvent - We are using this to display the state of the current load movement on the screen.
        /// Example Disconnected, PopulateMap, AcquireTag etc.
        /// </summary>
        private void OnStatusIndicatorUpdateEvent(StatusIndicatorUpdateEventArgs e)
        {
            // Maps the indicator color onto both the status bar and the read circle, then sets the
            // bar text and font size and flashes the circle for read events. Any exception is
            // swallowed, and the controls keep whatever state they had reached.
            try
            {
                switch (e.IndicatorColor)
                {
                    case StatusIndicator.Colors.Green:
                        lblProcessStatus.BackColor = Color.Green;
                        imgReadIndicator.BackColor = Color.Green;
                        break;
                    case StatusIndicator.Colors.Red:
                        lblProcessStatus.BackColor = Color.Red;
                        imgReadIndicator.BackColor = Color.Red;
                        break;
                    case StatusIndicator.Colors.Yellow:
                        lblProcessStatus.BackColor = Color.Yellow;
                        imgReadIndicator.BackColor = Color.Yellow;
                        break;
                    case StatusIndicator.Colors.Blue:
                        lblProcessStatus.BackColor = Color.LightBlue;
                        imgReadIndicator.BackColor = Color.LightBlue;
                        break;
                    case StatusIndicator.Colors.Original:
                        // Restores the color saved in Tag by the constructor.
                        lblProcessStatus.BackColor = (Color)lblProcessStatus.Tag;
                        imgReadIndicator.BackColor = (Color)lblProcessStatus.Tag;
                        break;
                    default:
                        break;
                }
                // Builds the bar text. For example, description "Acquire Tag" with status "ABC"
                // becomes "Acquire Tag - ABC", shown in upper case; an empty status adds no dash.
                // IndicatorStatus must be non-null because its Length is read.
                string Indicatortext = "";
                if (e.IndicatorDescription != null)
                {
                    Indicatortext = e.IndicatorDescription;
                }
                if (e.IndicatorStatus.Length > 0)
                {
                    Indicatortext = Indicatortext + " - " + e.IndicatorStatus;
                }
                int indicatorSmallText = AppConfigManager.Configuration.ProcessLabelSmallFontSizeCharacterCount;
                int indicatorMediumText = AppConfigManager.Configuration.ProcessLabelMediumFontSizeCharacterCount;
                // Longer text gets a smaller font so it fits the bar. For example, with thresholds
                // small = 40 and medium = 25, 45 characters give Small, 30 give Medium and 10 give
                // Tall. Medium is reached only when the small threshold is above the medium one.
                if (Indicatortext.Length >= indicatorSmallText)
                {
                    lblProcessStatus.FontSize = MetroFramework.MetroLabelSize.Small;
                }
                else if ((Indicatortext.Length < indicatorSmallText) && (Indicatortext.Length >= indicatorMediumText))
                {
                    lblProcessStatus.FontSize = MetroFramework.MetroLabelSize.Medium;
                }
                else
                {
                    lblProcessStatus.FontSize = MetroFramework.MetroLabelSize.Tall;
                }
                // The bar shows the text in upper case regardless of how the state machine wrote
                // it.
                lblProcessStatus.Text = Indicatortext.ToUpper();

                // Read events turn the circle green and restart the one-second reset timer, so the
                // circle stays green while reads keep arriving within a second; any other
                // description turns it red at once.
                if (e.IndicatorDescription.Contains("ReRead") || e.IndicatorDescription.Contains("Acquire Tag"))
                {
                    tmrReadIndicatorReset.Stop();
                    imgReadIndicator.BackgroundImage = Properties.Resources.GreenCircle;
                    tmrReadIndicatorReset.Start();
                }
                else
                {
                    imgReadIndicator.BackgroundImage = Properties.Resources.RedCircle;
                }
            }
            catch (Exception er)
            {
            }
        }
        /// <summary>
        /// Since we have changed parent form, the OperatorInterfaceForm_Load not longer works.  As such we will do operations on a timer.
        /// After we get connected to the RFIDReader starts the load move.
        /// If we are connected to the internet starts load of the map.
        /// </summary>
        private void tmrStartup_Tick(object sender, EventArgs e)
        {
            // Disabled first so the startup work runs once for each time the form is shown;
            // OperatorInterface_VisibleChanged enables it again.
            tmrStartup.Enabled = false;
            if (_ioContainer.RFIDReader.IsConnected == true)
            {
                StartMoveBoat();
            }
            if (_ioContainer.InternetMonitor.IsInternetConnected == true)
            {
                // Without internet no download starts here; InternetMonitor_InternetAccessAcquired
                // starts one when internet returns while the tracker tab is shown.
                _downloadMapAction.Start();
            }
            // Set last, so RFID reconnects that arrive before this tick do not start a second move
            // run.
            _started = true;
        }

        /// <summary>
        /// One retry per armed tick, since the timer disables itself before starting the download.
        /// </summary>
        private void tmrRetryMapDownload_Tick(object sender, EventArgs e)
        {
            tmrRetryMapDownload.Enabled = false;
            _downloadMapAction.Start();
        }
        /// <summary>
        /// Hides the form without closing it, so FormClosing does not run and all subscriptions
        /// stay attached. Showing it again enables tmrStartup.
        /// </summary>
        void btnBack_Click(object sender, EventArgs e)
        {
            AppConfigManager.Configuration.Initialize();
            TraceEntry trace = new TraceEntry("Back Button Clicked ", TraceLevel.Info, "System");
            Hide();

        }

        /// <summary>
        /// A new search button was clicked.
        /// 1.  Search to see if the current boat list already contains the HIN or VIN.  If so we will just notify the user (no show).
        /// 2.  Since its not in the boat list we will ask the database controller to load it for us.  This is done by the asset HIN or VIN and not by the tag.
        /// 3.  We may not find the asset.  In this case we place an asset alert dialog box.
        /// 4.  Once we have the boat information (asset location, status, etc) we will place a marker on the map and place it on the grid.
        ///
        /// </summary>
        void btnNewSearch_Click(object sender, EventArgs e)
        {
            // Manual HIN or VIN search. It checks the grid first and otherwise asks the database
            // for the asset asynchronously; DatabaseControl_BoatInformationLoadCompleteEvent
            // receives the result.
            try
            {
                string AssetID = txtNewSearch.Text;
                TraceEntry trace = new TraceEntry("Attempting manual search for asset: " + AssetID, TraceLevel.Info, "System");
                // The text is cleared and the search button hidden before the lookup, so a second
                // click cannot start a parallel search with the same text.
                txtNewSearch.Text = "";
                btnNewSearch.Visible = false;
                // Matching is done by the grid manager on the typed text as entered.
                if (_boatGridManager.AssetExistsInList(AssetID) == true)
                {
                    MetroFramework.MetroMessageBox.Show(this, "Asset " + AssetID + " is already in the current asset list", "Asset Search", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    new TraceEntry("Asset Is Already In List. HIN/VIN: " + AssetID, TraceLevel.Info, "System");
                    return;
                }

                // The handler is attached before the asynchronous call so the completion cannot
                // arrive first; the handler removes itself, so each search gets one callback.
                _ioContainer.DatabaseControl.BoatInformationLoadCompleteEvent += DatabaseControl_BoatInformationLoadCompleteEvent;
                _ioContainer.DatabaseControl.loadAssetInformationAsync(AssetID);
            }
            catch (Exception er) // Problem With Asset - Not Found etc.
            {
                // On an exception, the subscription is removed and the pending request is
                // cancelled before the error is shown.
                _ioContainer.DatabaseControl.BoatInformationLoadCompleteEvent -= DatabaseControl_BoatInformationLoadCompleteEvent;
                _ioContainer.DatabaseControl.CancelAsync();
                DialogResult result = MetroFramework.MetroMessageBox.Show(this, "Failed to search asset " + er.Message, "Search Asset", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("btnNewSearch_Click error dialog result: {0}", result), TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Receives the manual-search result. It detaches itself before marshaling, so a later
        /// database completion does not reach this handler unless a new search subscribes again.
        /// </summary>
        private void DatabaseControl_BoatInformationLoadCompleteEvent(object sender, CoreDatabaseControl.BoatInformationLoadCompleteEventArgs args)
        {
            _ioContainer.DatabaseControl.BoatInformationLoadCompleteEvent -= DatabaseControl_BoatInformationLoadCompleteEvent;
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { DatabaseControl_BoatInformationLoadCompleteEvent(sender, args); }));
            }
            else
            {
                if (args.error == true)
                {
                    DialogResult result = MetroFramework.MetroMessageBox.Show(this, "Failed to search for asset! " + args.errorString, "Asset Search", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    // The row is added even when AssetId is empty, but only assets with a
                    // non-empty id get a marker, since markers are keyed by id.
                    AddBoatToGrid(args.boatInformation);
                    if ((args.boatInformation.AssetId != null) && (args.boatInformation.AssetId != ""))
                    {
                        PlaceBoatMarker(args.boatInformation, "");
                    }
                    EnsureAllMapMarkersVisible();
                }
            }
        }

        #region Delegates
        /// <summary>
        /// Marks internet and core as down together, hides the internet-dependent buttons and puts
        /// error text on the load list and PDF tabs.
        /// </summary>
        void InternetMonitor_InternetAccessLost(object sender, InternetAccessLostEventArgs args)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { InternetMonitor_InternetAccessLost(sender, args); }));
            }
            else
            {
                lblOperatorInternetStatus.BackColor = Color.Red;
                lblOperatorInternetStatus.FlashState = FlashingMetroLabel.LabelFlashState.Flashing;
                lblOperatorCoreStatus.BackColor = Color.Red;
                lblOperatorCoreStatus.FlashState = FlashingMetroLabel.LabelFlashState.Flashing;
                btnLoadLoadList.Visible = false;
                SetRefreshMapButtonVisibility(false);
                btnRefreshMap.Visible = false;
                // The load list is emptied so no rows link to data that cannot be fetched.
                _loadListManager.Clear();
                setLoadListError(true, "No Internet Connection\nUnable to View Loads");
                setPDFError(true, "No Internet Connection Unable to Display PDF");
            }
        }

        /// <summary>
        /// Restores the internet label and re-enables the controls for the current tab. On the
        /// tracker tab it also starts a map download, so a failed offline download recovers.
        /// </summary>
        void InternetMonitor_InternetAccessAcquired(object sender, InternetAccessAcquiredEventArgs args)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { InternetMonitor_InternetAccessAcquired(sender, args); }));
            }
            else
            {
                lblOperatorInternetStatus.BackColor = Color.Green;
                lblOperatorInternetStatus.FlashState = FlashingMetroLabel.LabelFlashState.Solid;
                if (tabControlMain.SelectedTab == tabPageBoatTracker)
                {
                    btnRefreshMap.Visible = true;
                    SetRefreshMapButtonVisibility(true);
                    // A map download is started only when internet returns on the tracker tab.
                    // Other tabs get the map on the next _downloadMapAction.Start().
                    _downloadMapAction.Start();
                }
                else if (tabControlMain.SelectedTab == tabPageLoadList)
                {
                    btnLoadLoadList.Visible = true;
                }
                else if (tabControlMain.SelectedTab == tabPagePDFViewer)
                {
                }
                // Core is treated as down when its label is dark red or red; otherwise the load
                // list error is cleared, which can trigger an automatic refresh in
                // setLoadListError.
                if (lblOperatorCoreStatus.BackColor == Color.DarkRed || lblOperatorCoreStatus.BackColor == Color.Red)  // Core in Error
                {
                    setLoadListError(true, "No Core Connection\nUnable to View Loads");
                }
                else
                {
                    setLoadListError(false, "");
                }
                // Only the label is hidden; webBrowser2 is made visible again by loadPDF.
                lblErrorPDF.Visible = false;
            }
        }
        #endregion
        
        private void OperatorInterface_Load(object sender, EventArgs e)
        {
            
            // Probably should we do bringToFronts at the Constructor.  Done at start up,  not when visible is changed.
            gridBoats.BringToFront();
            // Docking is applied in z-order, so bringing the Fill-docked browser to the front
            // after the Top-docked grid lets it take only the space left below the grid; the load
            // list pair follows the same order.
            webBrowser.BringToFront();
            lblLoadList.BringToFront();
            gridLoadList.BringToFront();
            // Error labels are brought to the front last so they draw over the grids they cover.
            lblErrorLoads.BringToFront();
            lblErrorPDF.BringToFront();
            // The keyboard button needs its parent form and the text box that receives its keys;
            // the designer leaves FocusControl null.
            btnOnScreenKeyboardHINSearch.SetParentForm(this);
            btnOnScreenKeyboardHINSearch.FocusControl = txtNewSearch;
        }

        void CoreCallbackHandler_RFIDTagReadEvent(RFIDTagReadInfo TagInfo)
        {
        }
        /// <summary>
        /// Core pushes load status changes; once on the UI thread, the new status and row pointer
        /// are passed to the boat grid for that asset id.
        /// </summary>
        void CoreCallbackHandler_LoadStatusChangedEvent(LoadStatus newLoadStatus)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => { CoreCallbackHandler_LoadStatusChangedEvent(newLoadStatus); }));
                return;
            }
            UpdateAssetLoadStatus(newLoadStatus.AssetId, newLoadStatus.LoadStatus, newLoadStatus.RowPointer);
        }

        /// <summary>
        /// Detaches the handlers the constructor attached, other than the retry timer's own tick,
        /// then shuts down both grid managers.
        /// </summary>
        void OperatorInterface_FormClosing(object sender, FormClosingEventArgs e)
        {
            _boatTrackerSM.StateMachineCompleteEvent -= _boatTrackerSM_StateMachineCompleteEvent;
            _boatTrackerSM.StateMachineStatusEvent -= _boatTrackerSM_StateMachineStatusEvent;
            _boatTrackerSM.StateMachineStatusIndicatorEvent -= _boatTrackerSM_StateMachineStatusIndicatorEvent;
            _boatTrackerSM.TagAcquiredEvent -= _boatTrackerSM_TagAcquiredEvent;
            _boatTrackerSM.TagLostEvent -= _boatTrackerSM_TagLostEvent;

            _mapController.MapDownloadCompleteEvent -= _mapController_MapDownloadCompleteEvent;

            _ioContainer.RFIDReader.ConnectionStatusChanged -= RFIDReader_ConnectionStatusChanged;

            webBrowser.ConsoleMessage -= webBrowser_ConsoleMessage;
            _mapController.JavascriptExecutedEvent -= _mapController_JavascriptExecutedEvent;

            _ioContainer.InternetMonitor.InternetAccessAcquired -= InternetMonitor_InternetAccessAcquired;
            _ioContainer.InternetMonitor.InternetAccessLost -= InternetMonitor_InternetAccessLost;

            _ioContainer.LocationController.LocationAcquired -= LocationController_LocationAcquired;
            _ioContainer.LocationController.LocationLost -= LocationController_LocationLost;

            _boatGridManager.Shutdown();
            _loadListManager.Shutdown();
            CoreCallbackHandler.LoadStatusChangedEvent -= CoreCallbackHandler_LoadStatusChangedEvent;
            CoreCallbackHandler.RFIDTagReadEvent -= CoreCallbackHandler_RFIDTagReadEvent;
        }

        /// <summary>
        /// Each time the form is shown, it re-arms the startup timer, applies the hyperlink colors
        /// for the current theme and matches the search controls to the selected tab.
        /// </summary>
        private void OperatorInterface_VisibleChanged(object sender, EventArgs e)
        {
            if (Visible)
            {
                tmrStartup.Enabled = true;

                if (ApplicationData.Theme == MetroFramework.MetroThemeStyle.Dark)
                {
                    // The boat grid uses black links in both themes; only the load list colors
                    // change with the theme.
                    _boatGridManager.SetHyperlinkColor(Color.FromArgb(0, 0, 0), Color.FromArgb(0, 0, 0));// Which Load Hyperlink 
                    _loadListManager.SetHyperlinkColor(Color.FromArgb(155, 170, 194),Color.FromArgb(155, 194, 162));  //  Load List Hyperlink color;VisitedColor
                }
                else  // Light Theme
                {
                    _boatGridManager.SetHyperlinkColor(Color.FromArgb(0, 0, 0), Color.FromArgb(0, 0, 0));// Which Load Hyperlink 
                    _loadListManager.SetHyperlinkColor(Color.FromArgb(0, 0, 255), Color.FromArgb(128, 0, 128));  //  Load List Hyperlink color;VisitedColor
                }
                if (tabControlMain.SelectedTab == tabPageBoatTracker)
                {
                    ShowSearchControls();
                }
                else
                {
                    HideSearchControls();
                }


            }
        }
        void _mapController_JavascriptExecutedEvent(object sender, GoogleMapsHelper.GoogleDynamicMapAPIController.JavascriptExecutedEventArgs args)
        {
        }

        #region Handlers
        /// <summary>
        /// Keeps the search button in step with the text box and treats Enter as a click on it.
        /// </summary>
        private void txtNewSearch_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                // With empty text the button is hidden and Enter does nothing.
                btnNewSearch.Visible = (txtNewSearch.Text.Length > 0);
                if (btnNewSearch.Visible == false)
                {
                    return;
                }
                // Keys.Enter and Keys.Return share the value 13, so both tests match the same key.
                if ((e.KeyCode == Keys.Enter) || (e.KeyValue == (int)Keys.Return))
                {
                    e.Handled = true;
                    btnNewSearch.PerformClick();
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in txtNewSearch_KeyUp: " + er.Message, TraceLevel.Error, "System");
            }
        }
        /// <summary>
        /// Centers the map on the last known fix only while that fix is valid; otherwise the press
        /// is just logged.
        /// </summary>
        void btnCenterMap_Click(object sender, EventArgs e)
        {
            try
            {
                TraceEntry trace = new TraceEntry("Center Map Button Pressed", TraceLevel.Info, "System");
                if (_ioContainer.LocationController.LocationValid == true)
                {
                    LocationControllerDriver.DateStampedLocation dsl = _ioContainer.LocationController.LastKnownLocation;
                    _ioContainer.MapAPIController.SetMapCenter((float)dsl.latitude, (float)dsl.longitude);
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in btnCenterMap_Click: " + er.Message, TraceLevel.Error, "System");
            }
        }

        private void btnShowAllMarkers_Click(object sender, EventArgs e)
        {
            try
            {
                TraceEntry trace = new TraceEntry("Show All Markers Button Pressed", TraceLevel.Info, "System");
                _mapController.EnsureMapMarkersVisible();
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in btnShowAllMarkers_Click: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// With a load selected, the load's asset list is fetched again using the ShipGroup of its
        /// first detail; with no load, the map page is downloaded again.
        /// </summary>
        private void btnRefreshMap_Click(object sender, EventArgs e)
        {
            try
            {
                TraceEntry trace = new TraceEntry("Reload Map Button Pressed", TraceLevel.Info, "System");
                if ((selectedShipList != null) && (selectedShipList.Count > 0))
                {
                    _loadListManager.GetAssetList(selectedShipList[0].ShipGroup);
                }
                else
                {
                    DownloadMap();
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in btnRefreshMap_Click: " + er.Message, TraceLevel.Error, "System");
            }
        }
        #endregion

        private void btnOnScreenKeyboardHINSearch_Click(object sender, EventArgs e)
        {
            try
            {
                TraceEntry trace = new TraceEntry("Keyboard Button Pressed", TraceLevel.Info, "System");
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in btnOnScreenKeyboardHINSearch_Click: " + er.Message, TraceLevel.Error, "System");
            }

        }

        #region OperatorInterfaceForm Update Controls
        private void UpdateAsset(Asset asset)
        {
            try
            {
                _boatGridManager.UpdateAsset(asset);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in UpdateAsset: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Loads a load's PDF. The path is prefixed with the configured PDFPrefix, so argument
        /// "a.pdf" loads PDFPrefix followed by "a.pdf". A blank path shows "No PDF For Selected
        /// Load". Switching tabs first runs tabControlMain_SelectedIndexChanged, which is cancelled
        /// if the PDF tab is disabled.
        /// </summary>
        public void loadPDF(string pdfDestination, bool ChangeTab)
        {
            try
            {
                if (!string.IsNullOrWhiteSpace(pdfDestination))
                {
                    pdfDestination = AppConfigManager.Configuration.PDFPrefix + pdfDestination;
                    if (ChangeTab)
                    {
                        tabControlMain.SelectedTab = tabPagePDFViewer;
                    }
                    // Offline, the browser is hidden and the error text is shown instead of
                    // loading.
                    if (_ioContainer.InternetMonitor.IsInternetConnected)
                    {
                        webBrowser2.Visible = true;
                        webBrowser2.Load(pdfDestination);
                        lblErrorPDF.Visible = false;
                        new TraceEntry("Attempted to load PDF at location: " + pdfDestination, TraceLevel.Error, "System");
                    }
                    else
                    {
                        setPDFError(true, "No Internet Connection Unable to Display PDF");
                    }
                }
                else
                {
                    setPDFError(true, "No PDF For Selected Load");
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in loadPDF: " + er.Message, TraceLevel.Error, "System");
            }
        }

        private void UpdateAssetLoadStatus(string assetID, string newLoadStatus, string rowPointer)
        {
            _boatGridManager.UpdateAssetLoadStatus(assetID, newLoadStatus, rowPointer);
        }

        private void SetMarkerLocation(string pinName, float latitude, float longitude)
        {
            _mapController.SetMarkerLocation(pinName, latitude, longitude);
        }

        #endregion

        #region Boat List Color Control
        /// <summary>
        /// Adds a grid row for the asset. With no load selected, it also keeps only the MAX_BOATS
        /// most recent boats, evicting the oldest marker and row.
        /// </summary>
        public void AddBoatToGrid(Asset asset)
        {
            if (asset == null) return;   // HACK to Consider exceptions.

            try
            {
                if (selectedShipList == null)
                {
                    // Queued before the row is added, so the eviction below always counts the new
                    // boat.
                    _recentBoats.Enqueue(asset);
                    _boatGridManager.AddBoatToGrid(asset);

                    // remove old boats from list, if over the limit
                    if (_recentBoats.Count > MAX_BOATS)
                    {
                        // Marker and row are removed in separate try blocks, so a failed marker
                        // removal still removes the row.
                        Asset dequeued = _recentBoats.Dequeue();
                        try
                        {
                            RemoveBoatMarker(dequeued);
                        }
                        catch (Exception ex) { Console.WriteLine("Marker removal failed: " + ex.Message); }
                        try
                        {
                            _boatGridManager.RemoveBoatFromGrid(dequeued);
                        }
                        catch (Exception ex) { Console.WriteLine("Grid removal failed: " + ex.Message); }
                    }
                }
                else
                {
                    // With a load selected, every asset is added and no cap applies.
                    _boatGridManager.AddBoatToGrid(asset);
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in AddBoatToGrid: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Removes the marker before the row; both are found by the asset's id.
        /// </summary>
        public void RemoveBoatFromGrid(Asset asset)
        {
            try
            {
                RemoveBoatMarker(asset);
                _boatGridManager.RemoveBoatFromGrid(asset);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in RemoveBoatFromGrid: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        ///  Places a marker for the asset on the map.  The "normal" boat marker moving passes no icon.
        /// </summary>
        public void PlaceBoatMarker(Asset asset, string icon)
        {
            try
            {
                //don't key map on hull ID if it is null, just hope there's only one of them
                if ((asset.AssetId != null) && (asset.AssetId != ""))
                {
                    string markerName = asset.AssetId;// key
                    string markerTitle = asset.AssetId;
                    float latitude = (float)asset.Latitude;
                    float longitude = (float)asset.Longitude;
                    // The asset's decimal coordinates are narrowed to float for the map API; the
                    // id is used as the marker key, title and label.
                    _mapController.AddMarker(markerName, latitude, longitude, icon, markerTitle, markerTitle);
                    // The info window text is built from the asset and attached under the same
                    // key.
                    string infoWindowContent = ProgramControlGlobal.GenerateBoatMarkerInfoWindowString(markerName, asset);
                    _mapController.SetMarkerInfoWindow(markerName, infoWindowContent);
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in PlaceBoatMarker: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Removes the marker named by the asset's id; a null asset ends in the logged exception.
        /// </summary>
        public void RemoveBoatMarker(Asset asset)
        {
            try
            {
                string markerName = asset.AssetId;
                _mapController.RemoveMarker(markerName);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in RemoveBoatMarker: " + er.Message, TraceLevel.Error, "System");
            }
        }

        #endregion

        #region Map Control
        /// <summary>
        /// The map wrappers below log and swallow controller exceptions, so the handlers calling
        /// them keep running.
        /// </summary>
        public void SetMapZoom(int zoom)
        {
            try
            {
                _mapController.SetMapZoom(zoom);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in SetMapZoom: " + er.Message, TraceLevel.Error, "System");
            }

        }

        public void SetMapCenter(float latitude, float longitude)
        {
            try
            {
                _mapController.SetMapCenter(latitude, longitude);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in SetMapCenter: " + er.Message, TraceLevel.Error, "System");
            }
        }

        public void EnsureAllMapMarkersVisible()
        {
            try
            {
                _mapController.EnsureMapMarkersVisible();
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in EnsureAllMapMarkersVisible: " + er.Message, TraceLevel.Error, "System");
            }
        }

        public void EnsureMapMarkersVisible(List<string> markerNames)
        {
            try
            {
                _mapController.EnsureMapMarkersVisible(markerNames);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in EnsureMapMarkersVisible: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Shows a selected load on the tracker tab. Markers and grid are cleared, the you-are-here
        /// marker is redrawn, each asset is added, and the map is fitted around all markers.
        /// </summary>
        public void DisplayAssetsForLoad(List<Asset> Assets)
        {
            try
            {
                // Switching tabs runs tabControlMain_SelectedIndexChanged, which can restart the
                // move process.
                tabControlMain.SelectedTab = tabPageBoatTracker;

                _mapController.RemoveAllMarkers();
                _boatGridManager.Clear();         
                _boatGridManager.checkForSelectedAssets();
                PlaceMyMarker();

                foreach (Asset asset in Assets)
                {
                    // Assets of tag type Unknown (items) get a grid row but no map marker.
                    if(asset.TagType != Zalrero128.TagType.Unknown)
                    {
                        PlaceBoatMarker(asset, "");
                    }
                    AddBoatToGrid(asset);
                }
                EnsureAllMapMarkersVisible();
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in DisplayAssetsForLoad: " + er.Message, TraceLevel.Error, "System");
            }
        }
        #endregion 
        /// <summary>
        /// Cancels selection of disabled tabs; the tag acquired handler disables the load list and
        /// PDF tabs while an asset is moving.
        /// </summary>
        private void tabControlMain_Selecting(object sender, TabControlCancelEventArgs e)
        {
            try
            {
                if (e.TabPage == null)
                {
                    return;
                }
                if (e.TabPage.Enabled == false)
                {
                    e.Cancel = true;
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in tabControlMain_Selecting: " + er.Message, TraceLevel.Error, "System");
            }
        }

        // Control Functions
        private void EnableActionButtons()
        {
            SetActionButtonStatus(true);
        }

        private void DisableActionButtons()
        {
            SetActionButtonStatus(false);
        }
        /// <summary>
        /// Only the Back button is affected; btnBack is checked for null because this can run after
        /// the controls are gone.
        /// </summary>
        private void SetActionButtonStatus(bool enabled)
        {
            try
            {
                if (btnBack == null)
                {
                    return;
                }
                btnBack.Enabled = enabled;
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in SetActionButtonStatus: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Called from outside the form when core connectivity changes. It uses Invoke, so the
        /// caller waits until the label and load list are updated on the UI thread.
        /// </summary>
        public void UpdateCoreStatusLabel(bool newStatus)
        {
            try
            {
                if(lblOperatorCoreStatus == null)
                {
                    return;
                }
                if (lblOperatorCoreStatus.InvokeRequired == true)
                {
                    lblOperatorCoreStatus.Invoke(new Action(() => UpdateCoreStatusLabel(newStatus)));
                }
                else
                {
                    // if core is connected
                    if (newStatus==true)
                    {
                        // set core status label on OIF
                        lblOperatorCoreStatus.BackColor = Color.Green;
                        // Green is the value the load list code tests to decide that core is
                        // connected.
                        lblOperatorCoreStatus.FlashState = FlashingMetroLabel.LabelFlashState.Solid;

                        // clicking on the 'Load List' tab
                        if (tabControlMain.SelectedTab == tabPageLoadList)
                        {
                            btnLoadLoadList.PerformClick();

                            // HACK - turn off error message immediately after displaying
                            setLoadListError(false, "");
                        }
                    }
                    else
                    {
                        // set core status label on OIF
                        lblOperatorCoreStatus.BackColor = Color.Red;
                        lblOperatorCoreStatus.FlashState = FlashingMetroLabel.LabelFlashState.Flashing;

                        // if user is ON Load List tab        
                        if (tabControlMain.SelectedTab == tabPageLoadList)    // if user is on the load tabs
                        {
                            // if internet is connected, show error gracefully to user on Load List page 
                            if(_ioContainer?.InternetMonitor?.IsInternetConnected == true)
                            {
                                setLoadListError(true, "No Core Connection\nUnable to View Loads");
                            }
                            // else let the internet monitor deal with the visual change in OIF
                        }
                    }
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in UpdateCoreStatusLabel: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Shows or hides the load list error. An error also empties the grid, and clearing the
        /// error on the load list tab with an empty grid triggers a refresh. For example, core
        /// reconnecting while that tab is shown with no rows hides the error and clicks Refresh.
        /// </summary>
        private void setLoadListError(bool isError, string errorMessage = "")
        {
            try
            {
                // if core is disconnected while on Load List tab, remove all boat information & hypelinks to them
                if (isError == true)
                {
                    gridLoadList.Rows.Clear();
                }


                // The refresh button is shown exactly when no error is shown.
                lblErrorLoads.Visible = isError;
                btnLoadLoadList.Visible = !isError;
                lblErrorLoads.Text = errorMessage;

                // HACK Load the list if "the Load List tab" / "no error" / "no rows in the grid" reconnect with Core
                if (isError == false && tabControlMain.SelectedTab == tabPageLoadList && gridLoadList.Rows.Count == 0)
                {
                    btnLoadLoadList.PerformClick();
                }
            }
            catch(Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in setLoadListError: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// The PDF browser and the error label are kept mutually exclusive: one is visible whenever
        /// the other is hidden.
        /// </summary>
        private void setPDFError(bool isError, string errorMessage = "")
        {
            try
            {             
                webBrowser2.Visible = !isError;
                lblErrorPDF.Visible = isError;                        
                lblErrorPDF.Text = errorMessage;                                
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in setPDFError: " + er.Message, TraceLevel.Error, "System");
            }
        }
        /// <summary>
        /// Loads the local map page from the Web folder under the application's startup path,
        /// centered on the last valid fix or, without one, on a new DateStampedLocation's
        /// coordinates, at the configured zoom level.
        /// </summary>
        private void DownloadMap()
        {
            try
            {
                string indexPath = System.Windows.Forms.Application.StartupPath + "\\Web\\index.html";
                LocationControllerDriver.DateStampedLocation dsl = new LocationControllerDriver.DateStampedLocation();
                dsl.DateTimeStamp = DateTime.Now;
                if (_ioContainer.LocationController.LocationValid == true)
                {
                    dsl.latitude = _ioContainer.LocationController.LastKnownLocation.latitude;
                    dsl.longitude = _ioContainer.LocationController.LastKnownLocation.longitude;
                }
                float centerPointLatitude = (float)dsl.latitude;
                float centerPointLongitude = (float)dsl.longitude;
                int zoomLevel = AppConfigManager.Configuration.ZalreRoImageZoomLevel;
                _mapController.DownloadMapFromFile(indexPath, centerPointLatitude, centerPointLongitude, zoomLevel);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in DownloadMap: " + er.Message, TraceLevel.Error, "System");
            }
        }


        /// <summary>
        /// Draws the you-are-here marker at the last known location under its configured name; it
        /// returns early before any fix exists. A valid fix uses the normal icon and an invalid one
        /// uses the question-mark icon, both from the configured icon URL. centerOnMe fits the map
        /// around every marker.
        /// </summary>
        private void PlaceMyMarker(bool centerOnMe = false)
        {
                     
            try
            {
                LocationControllerDriver.DateStampedLocation l = _ioContainer.LocationController.LastKnownLocation;
                if (l == null)
                    return;

                string selectedPinName = AppConfigManager.Configuration.GoogleMapsYouAreHereMarkerName;

                double selectedPinLatitude = _ioContainer.LocationController.LastKnownLocation.latitude;
                double selectedPinLongitude = _ioContainer.LocationController.LastKnownLocation.longitude;
               
                string markerIconURL = AppConfigManager.Configuration.GoogleMapsIconURL;
                string googleMapsYouAreHereIconPin = "";
                if (_ioContainer.LocationController.LocationValid == true)
                {
                    googleMapsYouAreHereIconPin = markerIconURL + "/" + AppConfigManager.Configuration.GoogleMapsYouAreHereMarkerIcon;
                }
                else
                {
                    googleMapsYouAreHereIconPin = markerIconURL + "/" + AppConfigManager.Configuration.GoogleMapsQuestionMarkIcon;
                }
                _mapController.AddMarker(selectedPinName, (float)selectedPinLatitude, (float)selectedPinLongitude, googleMapsYouAreHereIconPin, "", "");
                if (centerOnMe)
                {
                    _mapController.EnsureMapMarkersVisible();
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in PlaceMyMarker: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Moves the existing you-are-here marker to the last known location instead of adding it
        /// again.
        /// </summary>
        private void MoveMyMarker()
        {
            try
            {
                string selectedPinName = AppConfigManager.Configuration.GoogleMapsYouAreHereMarkerName;

                double selectedPinLatitude = _ioContainer.LocationController.LastKnownLocation.latitude;
                double selectedPinLongitude = _ioContainer.LocationController.LastKnownLocation.longitude;
                _mapController.SetMarkerLocation(selectedPinName, (float)selectedPinLatitude, (float)selectedPinLongitude);

                if (_boatGridManager.IsEmpty())
                {
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in MoveMyMarker: " + er.Message, TraceLevel.Error, "System");
            }
        }
        /// <summary>
        /// Starts the move process through the shared action; exceptions are logged.
        /// </summary>
        public void StartMoveBoat()
        {
            try
            {
                _boatMovingAction.Start();
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in StartMoveBoat: " + er.Message, TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Marks the move action complete. When that succeeds it stops the state machine with the
        /// back-button reason, whose completion event then hides the form, and returns true.
        /// </summary>
        private bool StopMoveBoat()
        {
            bool result = _boatMovingAction.SetCompleted();
            if (result == true)
            {
                _boatTrackerSM.StopWithReason(BACK_BUTTON_STOP_REASON);
                EnableActionButtons();
                return true;
            }
            return false;
        }



        #region Search HIN or VIN
        private void HideSearchControls()
        {
            try
            {
                SetSearchControlsVisibility(false);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in HideSearchControls: " + er.Message, TraceLevel.Error, "System");
            }
        }
        private void ShowSearchControls()
        {
            try
            {
                SetSearchControlsVisibility(true);
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in ShowSearchControls: " + er.Message, TraceLevel.Error, "System");
            }

        }
        /// <summary>
        /// The search button is only shown when the text box already holds text, matching
        /// txtNewSearch_KeyUp.
        /// </summary>
        private void SetSearchControlsVisibility(bool visibile)
        {
            try
            {
                lblNewSearch.Visible = visibile;
                txtNewSearch.Visible = visibile;
                btnNewSearch.Visible = visibile && (txtNewSearch.Text.Length > 0);
                btnCenterMap.Visible = visibile;
                btnOnScreenKeyboardHINSearch.Visible = visibile;
                btnShowAllMarkers.Visible = visibile;
                btnRefreshMap.Visible = visibile;
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in SetSearchControlsVisibility: " + er.Message, TraceLevel.Error, "System");
            }

        }

        // Called when the internet is disconnected.  We dont want the refresh map button to appear if the internet is disconnected and we are on the boat tracker tab, and somehow the form
        // is hidden,  then shown.
        private void SetRefreshMapButtonVisibility(bool visible)
        {
            try
            {
                if (InvokeRequired == true)
                {
                    BeginInvoke(new MethodInvoker(() => {
                    if (_started == true)
                    {
                        btnRefreshMap.Visible = visible;
                    }
                    }));
                }
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in SetRefreshMapButtonVisibility: " + er.Message, TraceLevel.Error, "System");
            }
        }
        #endregion

        /// <summary>
        /// Reads the loading geofence corners from the database and draws the area spanned by its
        /// top-left and bottom-right points on the map.
        /// </summary>
        private void DrawGeofence()
        {
            GeofenceCoordinates coordinates = _databaseController.GetLoadingGeofenceCoordinates();
            _mapController.DrawGeofenceFromTwoPoints(coordinates.TopLeftLatitude, coordinates.TopLeftLongitude, coordinates.BottomRightLatitude, coordinates.BottomRightLongitude);
        }

        /// <summary>
        /// The timer is never stopped here, so after its first start it keeps ticking each second
        /// and setting the circle red; each read restarts it, which gives a full second of green.
        /// </summary>
        private void tmrReadIndicatorReset_Tick(object sender, EventArgs e)
        {
            try
            {
                imgReadIndicator.BackgroundImage = Properties.Resources.RedCircle;
            }
            catch (Exception er)
            {
                TraceEntry trace = new TraceEntry("Unexpected exception in tmrReadIndicatorReset_Tick: " + er.Message, TraceLevel.Error, "System");
            }
        }
    }
}
