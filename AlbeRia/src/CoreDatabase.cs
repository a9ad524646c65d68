/*
 * Wraps one CoreClientControl behind a lock and turns its bool-plus-ref-response calls into return
 * values or exceptions. StartupCore must run before any query or update. Each query or update
 * holds the lock only around the remote call, checks that the control exists, and then throws when
 * the response is null, the call returned false or the response flags an error. While started,
 * connection, authentication, load status and tag read notifications from the control and the
 * static CoreCallbackHandler are relayed to this class's own events. The shipment and load queries
 * also store their raw results in static lists on OperatorInterfaceForm.
 */
using RenleTro.Zalrero.Core;
using RenleTro.Zalrero.Core.Shipping;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Collections.Concurrent;

namespace AlbeRia
{
    public class CoreDatabase
    {
        public event LoadStatusChangedDelegate LoadStatusChangedEvent;
        public event RFIDTagReadDelegate RFIDTagReadEvent;
        public event CoreClientControl.ConnectionStatusChangedDelegate ConnectionStatusChanged;
        public event CoreClientControl.AuthenticationChangedDelegate AuthenticationChanged;

        private CoreClientControl _coreControl;
        /// <summary>
        /// Guards _coreControl: startup, shutdown and every call into the control run under it, so
        /// shutdown cannot clear the field partway through a call.
        /// </summary>
        private object _coreControlLock;

        public CoreDatabase()
        {
            _coreControlLock = new object();
        }

        /// <summary>
        /// Does nothing if a control already exists, so a repeated call keeps the first serial
        /// number; the endpoint is read from configuration only when a new control is built.
        /// </summary>
        public void StartupCore(string serialNumber)
        {
            lock (_coreControlLock)
            {
                if (_coreControl != null)
                {
                    return;
                }
                string endpoint = AppConfigManager.Configuration.CoreControlEndPoint;
                _coreControl = new CoreClientControl(endpoint, serialNumber);
                _coreControl.ConnectionStatusChanged += _coreControl_ConnectionStatusChanged;
                _coreControl.AuthenticationChanged += _coreControl_AuthenticationChanged;
                // These events are static, so ShutdownCore must remove the handlers; otherwise a
                // later StartupCore would add them a second time and each callback would be
                // relayed twice.
                CoreCallbackHandler.LoadStatusChangedEvent += CoreCallbackHandler_LoadStatusChangedEvent;
                CoreCallbackHandler.RFIDTagReadEvent += CoreCallbackHandler_RFIDTagReadEvent;
                // Start is called only after every handler is attached, so changes raised during
                // or after Start reach this class's events.
                _coreControl.Start();
            }
        }

        /// <summary>
        /// The control is shut down and the field is cleared, so StartupCore can build a
        /// new one afterwards.
        /// </summary>
        public void ShutdownCore()
        {
            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    return;
                }
                // Handlers are removed before Shutdown, so nothing raised while the control shuts
                // down is relayed.
                _coreControl.ConnectionStatusChanged -= _coreControl_ConnectionStatusChanged;
                _coreControl.AuthenticationChanged -= _coreControl_AuthenticationChanged;
                CoreCallbackHandler.LoadStatusChangedEvent -= CoreCallbackHandler_LoadStatusChangedEvent;
                CoreCallbackHandler.RFIDTagReadEvent -= CoreCallbackHandler_RFIDTagReadEvent;
                _coreControl.Shutdown();
                _coreControl = null;
            }
        }

        /// <summary>
        /// Builds an Observation from the boat's last move and tag, stamped with the configured
        /// station name; coordinates are rounded to 7 places, e.g. 45.123456789 becomes 45.1234568.
        /// The observation is built outside the lock, so only the send waits on other callers.
        /// </summary>
        public void LogTagObservation(BoatInformation boatInformation)
        {
            Observation observation = new Observation();
            observation.ObservationTime = boatInformation.LastMoveInformation.DateTimeStamp;
            observation.EPCData = boatInformation.TagInformation.GetHexStringFull();
            observation.Antenna = boatInformation.Antenna;
            observation.StationName = AppConfigManager.Configuration.RFIDStationName;
            observation.ObsType = boatInformation.UpdateType;
            observation.Latitude = Math.Round(boatInformation.LastMoveInformation.latitude,7);
            observation.Longitude = Math.Round(boatInformation.LastMoveInformation.longitude, 7);

            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    throw new Exception("Core control has not been started!");
                }
                _coreControl.LogObservation(observation);
            }
        }

        /// <summary>
        /// Fetches shipments for the given groups. Each detail row in those groups that has a
        /// HIN_VIN gets its asset looked up, one call per row; every other row gets a placeholder
        /// Asset. Any failed lookup throws and discards the partial list.
        /// </summary>
        public AssetLoad GetAssetsForLoad(List<string> shipGroups)
        {
            List<Asset> assets= new List<Asset>();
            ShippingDtl lastShipDtl = new ShippingDtl();
            Shipments shiplist = null;
            var shipmentsFound = false;
            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    throw new Exception("Core control has not been started!");
                }
                // The lock is released between this query and each asset lookup, so a ShutdownCore
                // in between makes the next lookup throw.
                shipmentsFound = _coreControl.Shipments_GetByShipGroups(shipGroups, ref shiplist);
            }

            // Null is checked first because the error branch below reads ErrCode and ErrMsg from
            // the response.
            if (shiplist == null)
            {
                throw new Exception("Unknown Error");
            }

            if (!shipmentsFound || shiplist.IsError)
            {
                throw new Exception(String.Format("{0} ({1})", shiplist.ErrCode, shiplist.ErrMsg));
            }

            if (shiplist.ShipDtlList == null)
            {
                throw new Exception("ShipDtlList Returned Null");
            }
            // Replaces the form's static list with every returned row, including rows outside the
            // requested groups or without a HIN_VIN.
            OperatorInterfaceForm.selectedShipList = new List<ShippingDtl>();
            OperatorInterfaceForm.selectedShipList.AddRange(shiplist.ShipDtlList);
            foreach (ShippingDtl shipDtl in shiplist.ShipDtlList)
            {
                if (shipGroups.Contains(shipDtl.ShipGroup) && !String.IsNullOrEmpty(shipDtl.HIN_VIN))
                {
                    lastShipDtl = shipDtl;
                    Asset assetStatus = null;
                    bool result = false;
                    lock (_coreControlLock)
                    {
                        if (_coreControl == null)
                        {
                            throw new Exception("Core control has not been started!");
                        }
                        result = _coreControl.AssetMaster_GetByAssetId(shipDtl.HIN_VIN, ref assetStatus);
                    }

                    if (assetStatus == null)
                    {
                        throw new Exception("Unknown Error");
                    }

                    if (!result || assetStatus.IsError)
                    {
                        throw new Exception(String.Format("{0} ({1})", assetStatus.ErrCode, assetStatus.ErrMsg));
                    }
                    assets.Add(assetStatus);
                }
                else
                {
                    // The placeholder carries the row's Description, RowPointer and
                    // AssetShipStatus, and keeps the asset list the same length and order as
                    // ShipDtlList.
                    Asset boatStatus = new Asset(0, "", "", 0, RenroVo.Zalrero.TagStructure.Zalrero128.TagType.Unknown, shipDtl.Description, System.DateTime.Now, "", DateTime.Now, 0, 0, "", "", "", "","",shipDtl.RowPointer, "", "", "", "", "", DateTime.Now, "", shipDtl.AssetShipStatus, DateTime.Now, "", "", "", "");
                    assets.Add(boatStatus);
                }
            }
            // The list is never null at this point, so an AssetLoad is always returned; lastShipDtl holds
            // the last row that was looked up, or an empty ShippingDtl if none was.
            if (assets!=null)
            {
                return new AssetLoad(lastShipDtl, assets);
            }
            return null;
        }

        /// <summary>
        /// Queries masters with status Completed and with status Ready in one locked section and
        /// validates both responses. It returns the Ready rows followed by the Completed rows and
        /// copies that same order into the form's static shipMstrList.
        /// </summary>
        public List<ShippingMstr> LoadLoadList()
        {
            ShippingMstrResp completedShipmastResp = null;
            ShippingMstrResp readyShipmastResp = null;
            bool result = false;
            bool readyResult = false;
            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    throw new Exception("Core control has not been started!");
                }
                result = _coreControl.ShippingMstr_GetByLoadShipStatus("Completed", ref completedShipmastResp);
                readyResult= _coreControl.ShippingMstr_GetByLoadShipStatus("Ready", ref readyShipmastResp);
            }

            if (completedShipmastResp == null)
            {
                throw new Exception("Unknown Error");
            }

            if (!result || completedShipmastResp.IsError)
            {
                throw new Exception(String.Format("{0} ({1})", completedShipmastResp.ErrCode, completedShipmastResp.ErrMsg));
            }
            if (readyShipmastResp == null)
            {
                throw new Exception("Unknown Error");
            }

            if (!readyResult || readyShipmastResp.IsError)
            {
                throw new Exception(String.Format("{0} ({1})", readyShipmastResp.ErrCode, readyShipmastResp.ErrMsg));
            }
            //Update new shipping Mstr to the OperatorInterface form.
            List<ShippingMstr> allShippingMstrs = new List<ShippingMstr>(readyShipmastResp.ShippingMstrList);
            allShippingMstrs.AddRange(completedShipmastResp.ShippingMstrList);
            // A new list is assigned rather than cleared, so a reader still holding the old list
            // keeps its old contents.
            OperatorInterfaceForm.shipMstrList = new List<ShippingMstr>();
            OperatorInterfaceForm.shipMstrList.AddRange(readyShipmastResp.ShippingMstrList);
            OperatorInterfaceForm.shipMstrList.AddRange(completedShipmastResp.ShippingMstrList);
            return allShippingMstrs;
        }
        /// <summary>
        /// Returns the response only when the call succeeded and no error is flagged; otherwise it
        /// throws with the response's code and message.
        /// </summary>
        public Asset GetAssetInformation(string assetID)
        {
            Asset assetStatus = null;
            bool result = false;

            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    throw new Exception("Core control has not been started!");
                }
                result = _coreControl.AssetMaster_GetByAssetId(assetID, ref assetStatus);
            }

            if (assetStatus == null)
            {
                throw new Exception("Unknown Error");
            }

            if (!result || assetStatus.IsError)
            {
                throw new Exception(String.Format("{0} ({1})", assetStatus.ErrCode, assetStatus.ErrMsg));
            }
            return assetStatus;
        }
        public CoreResponse UpdateShippingDetail(ShippingDtl shipDtl)
        {
            // The caller's object is stamped with this station's name and the local time before
            // the upsert, and it keeps those values even if the upsert then throws.
            shipDtl.ForkTruck = AppConfigManager.Configuration.RFIDStationName;
            shipDtl.TimeStamp = System.DateTime.Now;

            CoreResponse rsp = null;
            bool result = false;

            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    throw new Exception("Core control has not been started!");
                }
                result = _coreControl.ShippingDtl_Upsert(shipDtl, ref rsp);
            }

            if (rsp == null)
            {
                throw new Exception("Unknown Error");
            }

            if (!result || rsp.IsError)
            {
                throw new Exception(String.Format("{0} ({1})", rsp.ErrCode, rsp.ErrMsg));
            }

            return rsp;
        }

        public CoreResponse UpdateShippingMaster(ShippingMstr shipMstr)
        {
            CoreResponse rsp = null;
            bool result = false;
            // TimeStamp is set before the lock is taken, so the caller's object carries the new
            // time even when the upsert fails.
            shipMstr.TimeStamp = System.DateTime.Now;
            lock (_coreControlLock)
            {
                if (_coreControl == null)
                {
                    throw new Exception("Core control has not been started!");
                }
                result = _coreControl.ShippingMstr_Upsert(shipMstr, ref rsp);
            }

            if (rsp == null)
            {
                throw new Exception("Unknown Error");
            }

            if (!result || rsp.IsError)
            {
                throw new Exception(String.Format("{0} ({1})", rsp.ErrCode, rsp.ErrMsg));
            }

            return rsp;
        }

        /// <summary>
        /// Each relay uses a null-conditional invoke, so a notification with no subscribers is
        /// dropped.
        /// </summary>
        private void CoreCallbackHandler_RFIDTagReadEvent(RFIDTagReadInfo TagInfo)
        {
            RFIDTagReadEvent?.Invoke(TagInfo);
        }

        private void CoreCallbackHandler_LoadStatusChangedEvent(LoadStatus NewLoadStatus)
        {
            LoadStatusChangedEvent?.Invoke(NewLoadStatus);
        }

        private void _coreControl_AuthenticationChanged(object sender, CoreAuthResponse AuthRsp)
        {
            AuthenticationChanged?.Invoke(sender, AuthRsp);
        }

        private void _coreControl_ConnectionStatusChanged(object sender, bool IsConnected)
        {
            ConnectionStatusChanged?.Invoke(sender, IsConnected);
        }
    }
}
