// Stand-in for the Core service that part 007's CoreClientControl talks to (the real server can't be had).
// It hosts ICoreService over net.tcp (NetTcpBinding, security None), keeps assets, loads (shipping masters),
// load lines (shipping details), observations, labels and stations in memory, loaded from a data file, and
// calls LoadStatusChanged on the subscribed stations when a line's ship status changes.
// Sign-in: a key that is Base64 of "serial|id" (both non-empty) gets a token; any other key gets
// InvalidActivationKey; a request with an unknown token gets NotAuthorized.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Xml.Serialization;
using RenleTro.Zalrero.Core;
using RenleTro.Zalrero.Core.Shipping;

namespace CoreServer
{
    /// <summary>The stand-in's data: the data file fills the first three lists, requests change them.</summary>
    [XmlRoot("CoreData")]
    public class CoreData
    {
        public List<Asset> Assets = new List<Asset>();
        public List<ShippingMstr> Loads = new List<ShippingMstr>();
        public List<ShippingDtl> Lines = new List<ShippingDtl>();
        [XmlIgnore] public List<Observation> Observations = new List<Observation>();
        [XmlIgnore] public List<LabelPrint> Labels = new List<LabelPrint>();
        [XmlIgnore] public List<StationInfo> Stations = new List<StationInfo>();

        public static CoreData Load(string path)
        {
            using (var stream = File.OpenRead(path))
                return (CoreData)new XmlSerializer(typeof(CoreData)).Deserialize(stream);
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class CoreService : ICoreService
    {
        public const string DefaultAddress = "net.tcp://127.0.0.1:20051/RenroVo/Core";

        private readonly Dictionary<string, StationInfo> _tokens = new Dictionary<string, StationInfo>();
        private readonly List<ICoreServiceEvents> _subscribers = new List<ICoreServiceEvents>();

        public CoreService(CoreData data) { Data = data; }

        /// <summary>Everything the service holds; lock it while reading it from outside.</summary>
        public CoreData Data { get; }

        public static string AddressForPort(int port) => $"net.tcp://127.0.0.1:{port}/RenroVo/Core";

        /// <summary>Starts listening; Abort the host to stop (a duplex Close can wait long under Mono).</summary>
        public ServiceHost Open(string address)
        {
            var host = new ServiceHost(this, new Uri(address));
            var binding = new NetTcpBinding(SecurityMode.None) { CloseTimeout = TimeSpan.FromSeconds(2) };
            host.AddServiceEndpoint(typeof(ICoreService), binding, "");
            host.Open();
            return host;
        }

        public CoreAuthResponse AuthenticateStation(string activationKey)
        {
            string[] parts = null;
            try { parts = Encoding.UTF8.GetString(Convert.FromBase64String(activationKey ?? "")).Split('|'); }
            catch (FormatException) { }
            if (parts == null || parts.Length != 2 || parts[0].Length == 0 || parts[1].Length == 0)
                return new CoreAuthResponse(ErrorCode.InvalidActivationKey, "Invalid activation key");

            string token = Guid.NewGuid().ToString("N");
            lock (Data)
            {
                StationInfo stn = Data.Stations.FirstOrDefault(s => s.StnMaster.ActivationKey == activationKey);
                if (stn == null)
                {
                    stn = new StationInfo(new StationMaster(parts[1], "Serial " + parts[0], "127.0.0.1")
                        { StationType = "Station", ActivationKey = activationKey, CreationDate = DateTime.Now });
                    Data.Stations.Add(stn);
                }
                stn.StnMaster.AuthToken = token;
                stn.StnMaster.AuthTimestamp = DateTime.Now;
                stn.StationLoggedOn();
                _tokens[token] = stn;
            }
            return new CoreAuthResponse(token);
        }

        public void Subscribe()
        {
            var callback = OperationContext.Current.GetCallbackChannel<ICoreServiceEvents>();
            lock (_subscribers)
                if (!_subscribers.Contains(callback)) _subscribers.Add(callback);
        }

        public CoreResponse StationLogOff(string token) => Call(token, "Log Off", stn =>
        {
            stn.StationLoggedOff();
            _tokens.Remove(token);
            return new CoreResponse();
        });

        public string GetVersion() => "Core stand-in 1.0";

        public CoreResponse SetStationStatus(string token, StationStatus status) => Call(token, "Status", stn =>
        {
            stn.StnStatus.Copy(status);
            stn.StnStatus.IsOnLine = true;
            return new CoreResponse();
        });

        /// <summary>Keeps the observation and moves the asset that carries the tag to where it was seen.</summary>
        public CoreResponse LogObservation(string token, Observation obs) => Call(token, "Observation", stn =>
        {
            Data.Observations.Add(obs);
            foreach (Asset asset in Data.Assets.Where(a => !string.IsNullOrEmpty(a.EPCData)
                && string.Equals(a.EPCData, obs.EPCData, StringComparison.OrdinalIgnoreCase)))
            {
                asset.LastSeen = obs.ObservationTime;
                asset.LastSeenStation = obs.StationName;
                asset.Latitude = (decimal)obs.Latitude;
                asset.Longitude = (decimal)obs.Longitude;
            }
            return new CoreResponse();
        });

        public CoreResponse AssetMaster_Upsert(string token, Asset asset) => Call(token, "Asset Upsert", stn =>
        {
            Upsert(Data.Assets, asset, a => a.AssetId == asset.AssetId);
            return new CoreResponse();
        });

        public Asset AssetMaster_GetByAssetId(string token, string assetId) => Call(token, "Asset Get", stn =>
            Data.Assets.FirstOrDefault(a => a.AssetId == assetId)
            ?? new Asset(ErrorCode.DatabaseError, $"Asset {assetId} not found"));

        public AssetListResp AssetMaster_GetByStatus(string token, string status) => Call(token, "Asset Get", stn =>
            new AssetListResp(Data.Assets.Where(a => a.Status == status).ToList()));

        public AssetListResp AssetMaster_GetByLoadDate(string token, DateTime loadDate) => Call(token, "Asset Get", stn =>
            new AssetListResp(Data.Assets.Where(a => a.LoadDate.Date == loadDate.Date).ToList()));

        public CoreResponse ShippingMstr_Upsert(string token, ShippingMstr mstr) => Call(token, "Load Upsert", stn =>
        {
            Upsert(Data.Loads, mstr, m => m.ShipGroup == mstr.ShipGroup);
            return new CoreResponse();
        });

        public CoreResponse ShippingMstr_Delete(string token, string shipGroup) => Call(token, "Load Delete", stn =>
            Data.Loads.RemoveAll(m => m.ShipGroup == shipGroup) > 0 ? new CoreResponse()
                : new CoreResponse(ErrorCode.DatabaseError, $"Load {shipGroup} not found"));

        public ShippingMstrResp ShippingMstr_GetAll(string token) => Call(token, "Load Get", stn =>
            new ShippingMstrResp(Data.Loads.ToList()));

        public ShippingMstrResp ShippingMstr_GetByShipGroup(string token, string shipGroup) => Call(token, "Load Get", stn =>
            new ShippingMstrResp(Data.Loads.Where(m => m.ShipGroup == shipGroup).ToList()));

        public ShippingMstrResp ShippingMstr_GetByLoadShipStatus(string token, string status) => Call(token, "Load Get", stn =>
            new ShippingMstrResp(Data.Loads.Where(m => m.LoadShipStatus == status).ToList()));

        /// <summary>
        /// A line is the same line when its RowPointer matches, or without one when its ship group and
        /// HIN/VIN do. A new ship status goes to the line's asset and to every subscribed station.
        /// </summary>
        public CoreResponse ShippingDtl_Upsert(string token, ShippingDtl dtl)
        {
            LoadStatus changed = null;
            CoreResponse rsp = Call(token, "Line Upsert", stn =>
            {
                ShippingDtl old = Data.Lines.FirstOrDefault(d => string.IsNullOrEmpty(dtl.RowPointer)
                    ? d.ShipGroup == dtl.ShipGroup && d.HIN_VIN == dtl.HIN_VIN : d.RowPointer == dtl.RowPointer);
                if (old?.AssetShipStatus != dtl.AssetShipStatus)
                {
                    changed = new LoadStatus(dtl.HIN_VIN, dtl.AssetShipStatus, dtl.RowPointer);
                    foreach (Asset asset in Data.Assets.Where(a => !string.IsNullOrEmpty(a.AssetId) && a.AssetId == dtl.HIN_VIN))
                        asset.LoadStatus = dtl.AssetShipStatus;
                }
                Upsert(Data.Lines, dtl, d => d == old);
                return new CoreResponse();
            });
            if (changed != null) Push(changed);
            return rsp;
        }

        public ShippingDtlResp ShippingDtl_GetByShipGroup_HIN_VIN(string token, string shipGroup, string hinVin) => Call(token, "Line Get", stn =>
            new ShippingDtlResp(Data.Lines.Where(d => d.ShipGroup == shipGroup && d.HIN_VIN == hinVin).ToList()));

        public ShippingDtlResp ShippingDtl_GetByShipGroup(string token, string shipGroup) => Call(token, "Line Get", stn =>
            new ShippingDtlResp(Data.Lines.Where(d => d.ShipGroup == shipGroup).ToList()));

        /// <summary>The first requested load's header with the lines of all requested loads.</summary>
        public Shipments Shipments_GetByShipGroups(string token, List<string> shipGroups) => Call(token, "Shipments Get", stn =>
            new Shipments(Data.Loads.FirstOrDefault(m => shipGroups.Contains(m.ShipGroup)),
                Data.Lines.Where(d => shipGroups.Contains(d.ShipGroup)).ToList()));

        public CoreResponse PrintLabel_Insert(string token, LabelPrint label) => Call(token, "Label Insert", stn =>
        {
            if (Data.Labels.Any(l => l.AssetId == label.AssetId))
                return new CoreResponse(ErrorCode.DatabaseError, $"Label for {label.AssetId} exists");
            Data.Labels.Add(label);
            return new CoreResponse();
        });

        public CoreResponse PrintLabel_Update(string token, LabelPrint label) => Call(token, "Label Update", stn =>
        {
            int i = Data.Labels.FindIndex(l => l.AssetId == label.AssetId);
            if (i < 0) return new CoreResponse(ErrorCode.DatabaseError, $"No label for {label.AssetId}");
            Data.Labels[i] = label;
            return new CoreResponse();
        });

        public CoreResponse PrintLabel_Delete(string token, string assetId) => Call(token, "Label Delete", stn =>
            Data.Labels.RemoveAll(l => l.AssetId == assetId) > 0 ? new CoreResponse()
                : new CoreResponse(ErrorCode.DatabaseError, $"No label for {assetId}"));

        public LabelPrintListResp PrintLabel_GetByPrintLabel(string token, bool printLabel) => Call(token, "Label Get", stn =>
            new LabelPrintListResp(Data.Labels.Where(l => l.PrintLabel == printLabel).ToList()));

        public LabelPrintListResp PrintLabel_GetByReprintLabel(string token, bool reprintLabel) => Call(token, "Label Get", stn =>
            new LabelPrintListResp(Data.Labels.Where(l => l.ReprintLabel == reprintLabel).ToList()));

        public LabelPrintListResp PrintLabel_GetByAssetId(string token, string assetId) => Call(token, "Label Get", stn =>
            new LabelPrintListResp(Data.Labels.Where(l => l.AssetId == assetId).ToList()));

        public StationMasterListResponse StationMaster_GetAll(string token) => Call(token, "Station Get", stn =>
            new StationMasterListResponse(Data.Stations.Select(s => s.StnMaster).ToList()));

        public CoreResponse StationMaster_Update(string token, StationMaster master) => Call(token, "Station Update", stn =>
        {
            StationInfo target = Data.Stations.FirstOrDefault(s => s.Name == master.Name);
            if (target == null) return new CoreResponse(ErrorCode.InvalidStationNumber, $"No station {master.Name}");
            target.StnMaster.StationType = master.StationType;
            target.StnMaster.Description = master.Description;
            target.StnMaster.IPAddress = master.IPAddress;
            target.StnMaster.LicenseKey = master.LicenseKey;
            return new CoreResponse();
        });

        /// <summary>Runs a request of a signed-in station under the data lock, or answers NotAuthorized.</summary>
        private T Call<T>(string token, string transaction, Func<StationInfo, T> request) where T : CoreMessage, new()
        {
            lock (Data)
            {
                if (token == null || !_tokens.TryGetValue(token, out StationInfo stn))
                    return new T { ErrCode = ErrorCode.NotAuthorized, ErrMsg = "Station is not signed in" };
                stn.LogTransaction(transaction);
                return request(stn);
            }
        }

        private static void Upsert<T>(List<T> list, T item, Predicate<T> same)
        {
            int i = list.FindIndex(same);
            if (i < 0) list.Add(item); else list[i] = item;
        }

        /// <summary>Tells every subscribed station; a station that can't be reached is dropped.</summary>
        private void Push(LoadStatus status)
        {
            ICoreServiceEvents[] subscribers;
            lock (_subscribers) subscribers = _subscribers.ToArray();
            foreach (ICoreServiceEvents subscriber in subscribers)
            {
                try { subscriber.LoadStatusChanged(status); }
                catch (Exception) { lock (_subscribers) _subscribers.Remove(subscriber); }
            }
        }
    }
}
