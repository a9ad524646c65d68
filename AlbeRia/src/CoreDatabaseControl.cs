/*
 * Wraps a single CoreDatabase so callers can look up assets by tag, read the load list, fetch
 * assets for ship groups, log tag observations and update shipping detail and master records,
 * either synchronously or on background workers. Each asynchronous operation has its own worker. A
 * public ...Async method packs its input into a small args object, the worker's DoWork handler
 * calls the matching CoreDatabase method and stores an event-args result, and its
 * RunWorkerCompleted handler casts that result and raises the matching public event. Exceptions
 * and cancellation inside the workers come back as event args with error set. Connection,
 * authentication, load-status and tag-read events from the CoreDatabase are re-raised as they
 * arrive, and the synchronous methods return the same event-args types directly.
 */
using ZalraRex;
using RenroVo.Zalrero.TagStructure;
using RenroVo.Zalrero.TagStructure.NApex;
using RenleTro.RFID.EPCglobal.TDS;
using RenleTro.Zalrero.Core;
using RenleTro.Zalrero.Core.Shipping;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Net.Security;

namespace AlbeRia
{
    /// <summary>
    /// One CoreDatabase instance serves both the worker path and the synchronous path. Nothing in
    /// this class serialises a synchronous call against a running worker; both reach the same
    /// object.
    /// </summary>
    public class CoreDatabaseControl
    {
		#region Class-Specific Event Definitions

		public delegate void BoatInformationLoadCompleteEventHandler(object sender, BoatInformationLoadCompleteEventArgs args);

		/// <summary>
		/// Result of an asset lookup by tag. The success constructor sets only the asset, leaving
		/// error false and errorString null. The failure constructor leaves the asset null and
		/// builds the text: tag "ABC" with message "Cancelled" gives Failed to load information for
		/// tag "ABC" : Cancelled.
		/// </summary>
		public class BoatInformationLoadCompleteEventArgs
		{
			public Asset boatInformation;
			public bool error;
			public string errorString;

			public BoatInformationLoadCompleteEventArgs(Asset inBoatInformation)
			{
				boatInformation = inBoatInformation;
			}
			public BoatInformationLoadCompleteEventArgs(string tagInformation, bool inError, string inErrorString)
			{
				error = inError;
                errorString = "Failed to load information for tag \"" + tagInformation + "\" : " + inErrorString;
			}
		}

		public delegate void LoadListLoadCompleteEventHandler(object sender, LoadListLoadCompleteEventArgs args);

		public class LoadListLoadCompleteEventArgs
		{
			public List<ShippingMstr> loadList;
			public bool error;
			public string errorString;

			public LoadListLoadCompleteEventArgs(List<ShippingMstr> inLoadList)
			{
				loadList = inLoadList;
			}
			public LoadListLoadCompleteEventArgs(DateTime inDateTime, bool inError, string inErrorString)
			{
				error = inError;
				// The message is stored as given, with no prefix, unlike the tag-based and
				// ship-group-based args in this class.
				errorString = inErrorString;
			}
		}

		public delegate void GetAssetListCompleteEventHandler(object sender, GetAssetsForLoadCompleteEventArgs args);

		/// <summary>
		/// Result of fetching the assets for one or more ship groups. On success it carries the
		/// asset list and the ShippingDtl returned by the same CoreDatabase call; on failure both
		/// stay null.
		/// </summary>
		public class GetAssetsForLoadCompleteEventArgs
		{
			public List<Asset> AssetList;
			public ShippingDtl ShipDtl;

			public bool error;
			public string errorString;

			public GetAssetsForLoadCompleteEventArgs(List<Asset> inAssetList, ShippingDtl inShipDtl)
			{
				AssetList = inAssetList;
				ShipDtl = inShipDtl;
			}
			public GetAssetsForLoadCompleteEventArgs(List<string> inShipGroups, bool inError, string inErrorString)
			{
				error = inError;
				// As with the load-list args, the message is kept as given, with no added prefix.
				errorString = inErrorString;
			}
		}

		public delegate void BoatInformationUpdateCompleteEventHandler(object sender, BoatInformationUpdateCompleteEventArgs args);

		/// <summary>
		/// Result of logging a tag observation. On success, both update paths hand back the same
		/// BoatInformation object they were given.
		/// </summary>
		public class BoatInformationUpdateCompleteEventArgs
		{
			public BoatInformation boatInformation;
			public bool error;
			public string errorString;

			public BoatInformationUpdateCompleteEventArgs(BoatInformation inBoatInformation)
			{
				boatInformation = inBoatInformation;
			}
			public BoatInformationUpdateCompleteEventArgs(string tagInformation, bool inError, string inErrorString)
			{
				error = inError;
				errorString = "Failed to update information for tag \"" + tagInformation + "\" : " + inErrorString;
			}
		}

		public delegate void ShipDetailUpdateCompleteEventHandler(object sender, ShipDetailUpdateCompleteEventArgs args);

		/// <summary>
		/// Result of a shipping-detail update. Both update paths pass shipDtl.ShipGroup as the
		/// first failure argument, so the error text names the ship group.
		/// </summary>
		public class ShipDetailUpdateCompleteEventArgs
		{
			public ShippingDtl shipDtl;
			public bool error;
			public string errorString;

			public ShipDetailUpdateCompleteEventArgs(ShippingDtl inShipDtl)
			{
				shipDtl = inShipDtl;
			}
			public ShipDetailUpdateCompleteEventArgs(string shipDtl, bool inError, string inErrorString)
			{
				error = inError;
				errorString = "Failed to update information for shipping detail: \"" + shipDtl + "\" : " + inErrorString;
			}
		}

		public delegate void ShipMasterUpdateCompleteEventHandler(object sender, ShipMasterUpdateCompleteEventArgs args);


		/// <summary>
		/// Result of a shipping-master update. Both update paths build the failure text from the
		/// master's ShipGroup.
		/// </summary>
		public class ShipMasterUpdateCompleteEventArgs
		{
			public ShippingMstr shipMstr;
			public bool error;
			public string errorString;

			public ShipMasterUpdateCompleteEventArgs(ShippingMstr inShipMstr)
			{
				shipMstr = inShipMstr;
			}
			public ShipMasterUpdateCompleteEventArgs(string shipMstrString, bool inError, string inErrorString)
			{
				error = inError;
				errorString = "Failed to update shipping master information for shipping group: \"" + shipMstrString + "\" : " + inErrorString;
			}
		}



		#endregion

		#region CoreDatabase event delegation
		/// <summary>
		/// The first four events are re-raised from the CoreDatabase. The other six fire only when
		/// a worker completes; the synchronous methods never raise them.
		/// </summary>
		public event LoadStatusChangedDelegate LoadStatusChangedEvent;
        public event RFIDTagReadDelegate RFIDTagReadEvent;
        public event CoreClientControl.ConnectionStatusChangedDelegate ConnectionStatusChanged;
        public event CoreClientControl.AuthenticationChangedDelegate AuthenticationChanged;
		public event BoatInformationLoadCompleteEventHandler BoatInformationLoadCompleteEvent;
		public event LoadListLoadCompleteEventHandler LoadListLoadCompleteEvent;
		public event GetAssetListCompleteEventHandler GetAssetListCompleteEvent;
		public event BoatInformationUpdateCompleteEventHandler BoatInformationUpdateCompleteEvent;
		public event ShipDetailUpdateCompleteEventHandler ShipDetailUpdateCompleteEvent;
		public event ShipMasterUpdateCompleteEventHandler ShipMasterUpdateCompleteEvent;
		
		#endregion

		//Database Control
		CoreDatabase _databaseControl;

		//Background Workers and associated lists for async loading
		LockedBackgroundWorker _loadAssetInformationWorker;
		LockedBackgroundWorker _loadLoadListWorker;
		LockedBackgroundWorker _GetAssetListWorker;
		LockedBackgroundWorker _updateBoatInformationWorker;
		LockedBackgroundWorker _updateShipDetailWorker;
		LockedBackgroundWorker _updateShipMasterWorker;
		/// <summary>
		/// Lists all six workers so IsBusy and CancelAsync can act on them together. A new worker
		/// must be added here too, or those two methods will not see it.
		/// </summary>
		List<LockedBackgroundWorker> _workers;

		#region Construction and initialization
		/// <summary>
		/// Subscribes to the CoreDatabase events first, then builds each worker with cancellation
		/// enabled and its own DoWork and RunWorkerCompleted pair.
		/// </summary>
		public CoreDatabaseControl()
        {
			#region db control initialization

			_databaseControl = new CoreDatabase();
            _databaseControl.ConnectionStatusChanged += _databaseControl_ConnectionStatusChanged;
            _databaseControl.AuthenticationChanged += _databaseControl_AuthenticationChanged;
            _databaseControl.LoadStatusChangedEvent += _databaseControl_LoadStatusChangedEvent;
            _databaseControl.RFIDTagReadEvent += _databaseControl_RFIDTagReadEvent;
            #endregion

            #region workers initialziation
            _workers = new List<LockedBackgroundWorker>();

            _loadAssetInformationWorker = new LockedBackgroundWorker("Load Boat Information");
            _loadAssetInformationWorker.DoWork += _loadAssetInformationWorker_DoWork;
            _loadAssetInformationWorker.WorkerSupportsCancellation = true;
            _loadAssetInformationWorker.RunWorkerCompleted += _loadAssetInformationWorker_RunWorkerCompleted;

			_loadLoadListWorker = new LockedBackgroundWorker("Load Load List");
			_loadLoadListWorker.DoWork += _loadLoadListWorker_DoWork;
			_loadLoadListWorker.WorkerSupportsCancellation = true;
			_loadLoadListWorker.RunWorkerCompleted += _loadLoadListWorker_RunWorkerCompleted;

			_updateBoatInformationWorker = new LockedBackgroundWorker("Update Boat Information");
			_updateBoatInformationWorker.DoWork += _updateBoatInformationWorker_DoWork;
			_updateBoatInformationWorker.WorkerSupportsCancellation = true;
			_updateBoatInformationWorker.RunWorkerCompleted += _updateBoatInformationWorker_RunWorkerCompleted;

			_updateShipDetailWorker = new LockedBackgroundWorker("Update Shipping Detail Information");
			_updateShipDetailWorker.DoWork += _updateShipDetailWorker_DoWork;
			_updateShipDetailWorker.WorkerSupportsCancellation = true;
			_updateShipDetailWorker.RunWorkerCompleted += _updateShipDetailWorker_RunWorkerCompleted;

			_updateShipMasterWorker = new LockedBackgroundWorker("Update Shipping Master Information");
			_updateShipMasterWorker.DoWork += _updateShipMasterWorker_DoWork;
			_updateShipMasterWorker.WorkerSupportsCancellation = true;
			_updateShipMasterWorker.RunWorkerCompleted += _updateShipMasterWorker_RunWorkerCompleted;

			_GetAssetListWorker = new LockedBackgroundWorker("Get Asset List");
            _GetAssetListWorker.DoWork += _GetAssetsForLoad_DoWork;
            _GetAssetListWorker.WorkerSupportsCancellation = true;
            _GetAssetListWorker.RunWorkerCompleted += _GetAssetWorker_RunWorkerCompleted;

            // The order of this list only sets the order in which CheckBusy and CancelAsync visit
            // the workers.
            _workers.Add(_loadAssetInformationWorker);
            _workers.Add(_loadLoadListWorker);
            _workers.Add(_updateBoatInformationWorker);
			_workers.Add(_updateShipDetailWorker);
			_workers.Add(_updateShipMasterWorker);
			_workers.Add(_GetAssetListWorker);
            #endregion
        }

        #endregion

        #region Utility

        //This returns the values of the configured latitude and longitude bounds for the area designated for loading to mark the start and end of the loading process
        public GeofenceCoordinates GetLoadingGeofenceCoordinates()
		{
			// The corners are read from AppConfigManager.Configuration on each call rather than
			// being held in a field.
			float topLeftLat = AppConfigManager.Configuration.ZalreroGeofenceTopLeftLatitude;
			float topLeftLong = AppConfigManager.Configuration.ZalreroGeofenceTopLeftLongitude;

			float bottomRightLat = AppConfigManager.Configuration.ZalreroGeofenceBottomRightLatitude;
			float bottomRightLong = AppConfigManager.Configuration.ZalreroGeofenceBottomRightLongitude;

			return new GeofenceCoordinates(topLeftLat, topLeftLong, bottomRightLat, bottomRightLong);
		}

		#endregion

		#region Event Handlers
		/// <summary>
		/// Runs on the worker thread. CancellationPending is checked once, before the database
		/// call. A pending cancel is thrown and caught, so it is reported as an error result with
		/// message "Cancelled" rather than through e.Cancel.
		/// </summary>
		private void _loadAssetInformationWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			loadAssetInformationArgs args = (loadAssetInformationArgs)e.Argument;
			string tagInformation = args.tagInformation;

			try
			{
				if (_loadAssetInformationWorker.CancellationPending)
					throw new Exception("Cancelled");

				Asset boatInformation = _databaseControl.GetAssetInformation(tagInformation);

				// A null from GetAssetInformation means no match. It is turned into an error
				// result whose message repeats the tag text.
				if (boatInformation == null)
				{
					e.Result = new BoatInformationLoadCompleteEventArgs(tagInformation, true, "No Product With Tag Information \"" + tagInformation + "\" Found In Database");
				}
				else
				{
					e.Result = new BoatInformationLoadCompleteEventArgs(boatInformation);
				}

			}
			catch (Exception ex)
			{
				// Every exception lands here, so e.Result is always set when DoWork returns.
				e.Result = new BoatInformationLoadCompleteEventArgs(tagInformation, true, ex.Message);
			}
		}

		/// <summary>
		/// Splits the input on spaces and commas and drops empty pieces. For example, "G1, G2  G3"
		/// becomes G1, G2 and G3, and that list is what GetAssetsForLoad receives.
		/// </summary>
		private void _GetAssetsForLoad_DoWork(object sender, DoWorkEventArgs e)
		{
			GetAssetByShipGroupArgs args = (GetAssetByShipGroupArgs)e.Argument;
			List<string> shipGroupsList = new List<string>();
			string[] shipGroupsSplit = args.shipGroups.Split(new char[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);

			foreach (string shipGroup in shipGroupsSplit)
			{
				shipGroupsList.Add(shipGroup);
			}

			try
			{
				

				if (_GetAssetListWorker.CancellationPending)
					throw new Exception("Cancelled");

				var assetLoad = _databaseControl.GetAssetsForLoad(shipGroupsList);

				if (assetLoad.Assets.Count == 0)
				{
					// An empty asset list is reported as an error that names the first requested
					// group.
					e.Result = new GetAssetsForLoadCompleteEventArgs(shipGroupsList, true, "No Assets Found For Load\"" + shipGroupsList[0] +"\"");
				}
				else
				{
                    // On success, both the assets and the ShippingDtl from the same CoreDatabase
                    // call are passed on.
                    e.Result = new GetAssetsForLoadCompleteEventArgs(assetLoad.Assets, assetLoad.ShipDtl);
				}

			}
			catch (Exception ex)
			{
                e.Result = new GetAssetsForLoadCompleteEventArgs(shipGroupsList, true, ex.Message);
			}
		}

		/// <summary>
		/// Reads the load list. LoadLoadList is called without the requested date, which only
		/// reaches the args object.
		/// </summary>
		private void _loadLoadListWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			LoadListLoadArgs args = (LoadListLoadArgs)e.Argument;

			try
			{
				if (_loadLoadListWorker.CancellationPending)
					throw new Exception("Cancelled");

				// Copies the returned sequence into a new list so that Count can be checked. An
				// empty list is turned into a "No Loads Found" error.
				List<ShippingMstr> loadList = new List<ShippingMstr>(_databaseControl.LoadLoadList());

				
				if (loadList.Count == 0)
				{
					e.Result = new LoadListLoadCompleteEventArgs(args.dateTime, true, "No Loads Found");
				}
				else
				{
					e.Result = new LoadListLoadCompleteEventArgs(loadList);
				}

			}
			catch (Exception ex)
			{
				e.Result = new LoadListLoadCompleteEventArgs(args.dateTime, true, ex.Message);
			}
		}

		/// <summary>
		/// Logs one tag observation through the CoreDatabase, with the same single cancellation
		/// check as the other workers.
		/// </summary>
		private void _updateBoatInformationWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			UpdateBoatInformationArgs args = (UpdateBoatInformationArgs)e.Argument;
			BoatInformation boatInformation = args.boatInformation;

			try
			{
				if (_updateBoatInformationWorker.CancellationPending)
					throw new Exception("Cancelled");

				_databaseControl.LogTagObservation(boatInformation);

				e.Result = new BoatInformationUpdateCompleteEventArgs(boatInformation);

				
			}
			catch (Exception ex)
			{
				// The failure text names the boat by its tag URI string. The synchronous
				// UpdateBoatInformation uses HIN or VIN instead.
				e.Result = new BoatInformationUpdateCompleteEventArgs(boatInformation.TagInformation.GetTagUriString(), true, ex.Message);
			}
		}
		
		/// <summary>
		/// Sends one shipping-detail update. A pending cancel or a failure is reported under the
		/// detail's ShipGroup.
		/// </summary>
		private void _updateShipDetailWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			UpdateShipDetailArgs args = (UpdateShipDetailArgs)e.Argument;
			ShippingDtl shipDtl = args.shipDtl;

			try
			{
				if (_updateShipDetailWorker.CancellationPending)
					throw new Exception("Cancelled");

                _databaseControl.UpdateShippingDetail(shipDtl);

				e.Result = new ShipDetailUpdateCompleteEventArgs(shipDtl);

			}
			catch (Exception ex)
			{
				e.Result = new ShipDetailUpdateCompleteEventArgs(shipDtl.ShipGroup, true, ex.Message);
			}
		}

		/// <summary>
		/// Sends one shipping-master update. A pending cancel or a failure is reported under the
		/// master's ShipGroup.
		/// </summary>
		private void _updateShipMasterWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			UpdateShipMasterArgs args = (UpdateShipMasterArgs)e.Argument;
			ShippingMstr shipMstr = args.shipMstr;

			try
			{
				if (_updateShipMasterWorker.CancellationPending)
					throw new Exception("Cancelled");
				
				_databaseControl.UpdateShippingMaster(shipMstr);

				e.Result = new ShipMasterUpdateCompleteEventArgs(shipMstr);

			}
			catch (Exception ex)
			{
				e.Result = new ShipMasterUpdateCompleteEventArgs(shipMstr.ShipGroup, true, ex.Message);
			}
		}

		/// <summary>
		/// Casts e.Result without looking at e.Error or e.Cancelled. This relies on every DoWork
		/// handler catching its own exceptions and never setting e.Cancel, which keeps Result
		/// readable. The other completion handlers use the same pattern.
		/// </summary>
		private void _loadAssetInformationWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			BoatInformationLoadCompleteEventArgs workerResult = (BoatInformationLoadCompleteEventArgs)e.Result;
			BoatInformationLoadCompleteEvent?.Invoke(this, workerResult);
		}

		private void _loadLoadListWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			LoadListLoadCompleteEventArgs workerResult = (LoadListLoadCompleteEventArgs)e.Result;
			LoadListLoadCompleteEvent?.Invoke(this, workerResult);
		}

		private void _GetAssetWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			GetAssetsForLoadCompleteEventArgs workerResult = (GetAssetsForLoadCompleteEventArgs)e.Result;
			GetAssetListCompleteEvent?.Invoke(this, workerResult);
		}

		private void _updateBoatInformationWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			BoatInformationUpdateCompleteEventArgs workerResult = (BoatInformationUpdateCompleteEventArgs)e.Result;
			BoatInformationUpdateCompleteEvent?.Invoke(this, workerResult);
		}

		private void _updateShipDetailWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			ShipDetailUpdateCompleteEventArgs workerResult = (ShipDetailUpdateCompleteEventArgs)e.Result;
			ShipDetailUpdateCompleteEvent?.Invoke(this, workerResult);
		}

		private void _updateShipMasterWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			ShipMasterUpdateCompleteEventArgs workerResult = (ShipMasterUpdateCompleteEventArgs)e.Result;
			ShipMasterUpdateCompleteEvent?.Invoke(this, workerResult);
		}

		/// <summary>
		/// The tag-read delegate has no sender, so only the tag info is passed on.
		/// </summary>
		private void _databaseControl_RFIDTagReadEvent(RFIDTagReadInfo TagInfo)
		{
			RFIDTagReadEvent?.Invoke(TagInfo);
		}

		private void _databaseControl_LoadStatusChangedEvent(LoadStatus NewLoadStatus)
		{
			LoadStatusChangedEvent?.Invoke(NewLoadStatus);
		}

		/// <summary>
		/// Passes the CoreDatabase's sender through, so subscribers see that object as sender
		/// rather than this wrapper; the connection handler below does the same.
		/// </summary>
		private void _databaseControl_AuthenticationChanged(object sender, CoreAuthResponse AuthRsp)
        {
            AuthenticationChanged?.Invoke(sender, AuthRsp);
        }

        private void _databaseControl_ConnectionStatusChanged(object sender, bool IsConnected)
        {
            ConnectionStatusChanged?.Invoke(sender, IsConnected);
        }


		#endregion

		#region Multithread-based Methods

		/// <summary>
		/// Returns at once. The outcome arrives later through BoatInformationLoadCompleteEvent,
		/// carrying either the asset or an error.
		/// </summary>
		public void loadAssetInformationAsync(string tagInformation)
		{
			_loadAssetInformationWorker.RunWorkerAsync(new loadAssetInformationArgs(tagInformation));
		}

		public void GetLoadListAsync(DateTime date)
		{
			_loadLoadListWorker.RunWorkerAsync(new LoadListLoadArgs(date));
		}


		/// <summary>
		/// Takes the ship groups as one string, which the worker splits on spaces and commas. The
		/// synchronous GetAssetsForLoad takes a ready list instead.
		/// </summary>
		public void GetAssetListAsync(string shipGroup)
		{
			_GetAssetListWorker.RunWorkerAsync(new GetAssetByShipGroupArgs(shipGroup));
		}

		/// <summary>
		/// The outcome arrives through BoatInformationUpdateCompleteEvent. Each of the three update
		/// operations has its own worker, so updates of different kinds can be started side by
		/// side.
		/// </summary>
		public void UpdateBoatInformationAsync(BoatInformation boatInformation)
		{
			_updateBoatInformationWorker.RunWorkerAsync(new UpdateBoatInformationArgs(boatInformation));
		}

		public void UpdateShipDetailAsync(ShippingDtl shipDtl)
		{
			_updateShipDetailWorker.RunWorkerAsync(new UpdateShipDetailArgs(shipDtl));
		}

		public void UpdateShipMasterAsync(ShippingMstr shipMstr)
		{
			_updateShipMasterWorker.RunWorkerAsync(new UpdateShipMasterArgs(shipMstr));
		}
		#endregion

		#region Single-threaded methods

		/// <summary>
		/// Unlike the worker path, a null asset is not treated as an error here. The result then
		/// has a null asset and error false, so callers must check both.
		/// </summary>
		public BoatInformationLoadCompleteEventArgs loadAssetInformation(string tagInformation)
		{
			try
			{
				return new BoatInformationLoadCompleteEventArgs(_databaseControl.GetAssetInformation(tagInformation));
			}
			catch (Exception e)
			{
				return new BoatInformationLoadCompleteEventArgs(tagInformation, true, e.Message);
			}
		}

		/// <summary>
		/// There is no empty-list check here, so an empty load list comes back as a success holding
		/// a zero-length list.
		/// </summary>
		public LoadListLoadCompleteEventArgs GetLoadList(DateTime date)
		{
			try
			{
				return new LoadListLoadCompleteEventArgs(_databaseControl.LoadLoadList());
			}
			catch (Exception e)
			{
				return new LoadListLoadCompleteEventArgs(date, true, e.Message);
			}
		}


		/// <summary>
		/// Zero assets also come back as a success here. Only an exception produces an error
		/// result.
		/// </summary>
		public GetAssetsForLoadCompleteEventArgs GetAssetsForLoad(List<string> shipGroups)
		{
			try
			{
                var assetLoad = _databaseControl.GetAssetsForLoad(shipGroups);
                return new GetAssetsForLoadCompleteEventArgs(assetLoad.Assets, assetLoad.ShipDtl);
				
			}
			catch (Exception e)
			{
                return new GetAssetsForLoadCompleteEventArgs(shipGroups, true, e.Message);
			}
		}

		

		public BoatInformationUpdateCompleteEventArgs UpdateBoatInformation(BoatInformation boatInformation)
		{
			try
			{
				// Builds an Info-level TraceEntry before logging the observation. The tag object
				// is concatenated into the text, so its ToString decides what appears.
				new TraceEntry("Attempting to update boat information for boat : " + boatInformation.TagInformation, System.Diagnostics.TraceLevel.Info, "System");
				_databaseControl.LogTagObservation(boatInformation);

				return new BoatInformationUpdateCompleteEventArgs(boatInformation);
				
			}
			catch (Exception e)
			{
				// On failure the message identifies the boat by HIN for a Zalrero128 tag and
				// by VIN for a ZalreroTrl128 tag. Any other tag type leaves the identifier
				// empty.
				NApexTag tagInformation = boatInformation.TagInformation;
				string tagInformationString = "";
				if (tagInformation is Zalrero128)
				{
					tagInformationString = ((Zalrero128)tagInformation).HIN;
				}
				else if (tagInformation is ZalreroTrl128)
				{
					tagInformationString = ((ZalreroTrl128)tagInformation).VIN;
				}

				return new BoatInformationUpdateCompleteEventArgs(tagInformationString, true, e.Message);
			}
		}

		/// <summary>
		/// After a successful update, the trace names the item by Description and RowPointer when
		/// HIN_VIN is null, empty or whitespace, and by HIN_VIN otherwise. Either way, the error
		/// result is keyed by ShipGroup.
		/// </summary>
		public ShipDetailUpdateCompleteEventArgs UpdateShipDetail(ShippingDtl shipDtl)
		{
			try
			{
				_databaseControl.UpdateShippingDetail(shipDtl);

				if (String.IsNullOrWhiteSpace(shipDtl.HIN_VIN))
				{
					new TraceEntry("Updated AssetShipStatus to " + shipDtl.AssetShipStatus + " for item : " + shipDtl.Description + " (RowPointer: " + shipDtl.RowPointer + ")", System.Diagnostics.TraceLevel.Info, "System");
				}
				else
				{
					new TraceEntry("Updated AssetShipStatus to \"" + shipDtl.AssetShipStatus + "\" for asset ID : " + shipDtl.HIN_VIN, System.Diagnostics.TraceLevel.Info, "System");
				}
				return new ShipDetailUpdateCompleteEventArgs(shipDtl);
			}
			catch (Exception e)
			{
				// The test is written the other way round from the success branch, but the choice
				// is the same: HIN_VIN when present, RowPointer otherwise.
				if (!String.IsNullOrWhiteSpace(shipDtl.HIN_VIN))
				{
                    new TraceEntry("CoreDatabaseControl UpdateShipDetail error, Failed to update AssetShipStatus for Ship Detail with Hin_Vin: " + shipDtl.HIN_VIN, System.Diagnostics.TraceLevel.Error, "System");
                }
				else
				{
					new TraceEntry("CoreDatabaseControl UpdateShipDetail error, Failed to update AssetShipStatus for Ship Detail with Row Pointer: " + shipDtl.RowPointer, System.Diagnostics.TraceLevel.Error, "System");
				}
				return new ShipDetailUpdateCompleteEventArgs(shipDtl.ShipGroup, true, e.Message);
			}
		}

		/// <summary>
		/// Creates an Info-level TraceEntry naming the new LoadShipStatus and ship group on
		/// success, and an Error-level TraceEntry on failure, before returning the result.
		/// </summary>
		public ShipMasterUpdateCompleteEventArgs UpdateShipMaster(ShippingMstr shipMstr)
		{
			try
			{
				_databaseControl.UpdateShippingMaster(shipMstr);
				new TraceEntry("Updated LoadShipStatus to " + shipMstr.LoadShipStatus + " for ship group :" + shipMstr.ShipGroup, System.Diagnostics.TraceLevel.Info, "System");
				return new ShipMasterUpdateCompleteEventArgs(shipMstr);
			}
			catch (Exception e)
			{
				new TraceEntry("CoreDatabaseControl UpdateShipMaster error, Failed to update LoadShipStatus for ship group: " + shipMstr.ShipGroup, System.Diagnostics.TraceLevel.Error, "System");
				return new ShipMasterUpdateCompleteEventArgs( shipMstr.ShipGroup, true, e.Message);
			}
		}

		#endregion

		#region Core Management Methods
		/// <summary>
		/// True while any of the six workers is busy. Calls made through the synchronous methods
		/// are not counted.
		/// </summary>
		public bool IsBusy()
		{
			return CheckBusy();
		}

		/// <summary>
		/// Asks each busy worker to cancel. A request only matters if it lands before that worker's
		/// single CancellationPending check; after the database call has started, the operation
		/// runs on and reports its normal result.
		/// </summary>
		public void CancelAsync()
		{
			foreach (LockedBackgroundWorker activeWorker in _workers)
			{
				try {
                    
                    if (activeWorker.IsBusy)
                    {
                        activeWorker.CancelAsync();
                    }
                }
				catch(Exception ex)
				{

				}
			}
		}

		/// <summary>
		/// Passes the serial number straight to the CoreDatabase startup.
		/// </summary>
		public void StartupCore(string serialNumber)
		{
			_databaseControl.StartupCore(serialNumber);
		}

		public void ShutdownCore()
		{
			_databaseControl.ShutdownCore();
		}
		#endregion

		#region Utility

		/// <summary>
		/// These carrier types hand each ...Async call's input to its worker through the
		/// RunWorkerAsync argument. Each DoWork casts e.Argument back to the matching type, so a
		/// change to one side of a pair needs the same change on the other.
		/// </summary>
		internal class loadAssetInformationArgs
		{
			internal string tagInformation;

			internal loadAssetInformationArgs(string inTagInformation)
			{
				tagInformation = inTagInformation;
			}
		}

		internal class LoadListLoadArgs
		{
			internal DateTime dateTime;

			internal LoadListLoadArgs(DateTime inDateTime)
			{
				dateTime = inDateTime;
			}
		}

		internal class GetAssetByShipGroupArgs
		{
			internal string shipGroups;

			internal GetAssetByShipGroupArgs(string inShipGroups)
			{
				shipGroups = inShipGroups;
			}
		}

		internal class UpdateBoatInformationArgs
		{
			internal BoatInformation boatInformation;

			internal UpdateBoatInformationArgs(BoatInformation inBoatInformation)
			{
				boatInformation = inBoatInformation;
			}
		}
		internal class UpdateShipDetailArgs
		{
			internal ShippingDtl shipDtl;

			internal UpdateShipDetailArgs(ShippingDtl inShipDtl)
			{
				shipDtl = inShipDtl;
			}
		}

		internal class UpdateShipMasterArgs
		{
			internal ShippingMstr shipMstr;

			internal UpdateShipMasterArgs(ShippingMstr inShipMstr)
			{
				shipMstr = inShipMstr;
			}
		}

		/// <summary>
		/// Stops at the first busy worker and returns true. It returns false only after every
		/// worker in _workers reports not busy.
		/// </summary>
		private bool CheckBusy()
		{
			foreach (LockedBackgroundWorker activeWorker in _workers)
			{
				if (activeWorker.IsBusy)
				{
					return true;
				}
			}
			return false;
		}
		#endregion
	}
}
