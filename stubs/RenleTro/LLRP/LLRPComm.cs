// Stand-in for LLRPComm of the maker's RenleTro.RFID.EPCglobal.LLRP library (not served by any registry).
// It connects to the stand-in reader program (stubs/RfidReader) at "host[:port]" (default port 5084) and
// speaks plain text lines with it instead of binary LLRP:
//   reader -> READER serial=.. id=<hex> model=.. maker=.. firmware=.. antennas=N power=MIN..MAX   (on connect)
//   POWER <antenna> <dBm> | START <antenna,...> | STOP | PING  ->  OK or ERR <reason>
//   reader -> TAG <antenna> <PC hex> <EPC hex> <TID hex>   (each tag in the field, while started)
// The control messages are answered here from the reader's identity (capabilities, power table, success
// statuses); the antenna power of the configuration and of a started ROSpec is sent to the reader, and
// while a ROSpec is enabled and started each TAG line becomes an RO_ACCESS_REPORT.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using RenleTro.RFID.Impinj.LLRP;

namespace RenleTro.RFID.EPCglobal.LLRP
{
    public class LLRPComm
    {
        public const int DefaultPort = 5084;
        private const int ReplyTimeoutMs = 3000;
        private const double PowerStep_dBm = 0.25;

        public delegate void RoAccessReportHandler(LLRPComm sender, RO_ACCESS_REPORT report);
        public delegate void ReaderEventNotificationHandler(LLRPComm sender, ReaderEventNotificationData data);
        public delegate void KeepAliveHandler(LLRPComm sender);

        public event RoAccessReportHandler OnRoAccessReportReceived;
        public event ReaderEventNotificationHandler OnReaderEventNotification;
        public event KeepAliveHandler OnKeepAlive;

        private readonly object _requestLock = new object();
        private readonly BlockingCollection<string> _replies = new BlockingCollection<string>();
        private readonly Dictionary<uint, ROSpec> _roSpecs = new Dictionary<uint, ROSpec>();
        private readonly List<double> _powerTable = new List<double>();
        private Dictionary<string, string> _identity = new Dictionary<string, string>();
        private TcpClient _client;
        private StreamWriter _writer;
        private Thread _receiver;
        private volatile bool _connected;
        private volatile ROSpec _started;

        public bool IsConnected => _connected;

        /// <summary>Connects to the reader at "host" or "host:port" and reads its identity; IsConnected tells the result.</summary>
        public void ConnectAndWait(string address)
        {
            Disconnect();
            string[] hostPort = (address ?? "").Split(':');
            int port = hostPort.Length > 1 ? int.Parse(hostPort[1], CultureInfo.InvariantCulture) : DefaultPort;
            var client = new TcpClient();
            try
            {
                if (!client.ConnectAsync(hostPort[0], port).Wait(ReplyTimeoutMs)) throw new TimeoutException();
                client.ReceiveTimeout = ReplyTimeoutMs;
                var reader = new StreamReader(client.GetStream());
                string hello = reader.ReadLine();
                if (hello == null || !hello.StartsWith("READER ")) throw new IOException("not a reader: " + hello);
                _identity = hello.Split(' ').Skip(1).Select(kv => kv.Split(new[] { '=' }, 2))
                    .Where(kv => kv.Length == 2).ToDictionary(kv => kv[0], kv => kv[1]);
                BuildPowerTable();
                client.ReceiveTimeout = 0;
                _client = client;
                _writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\n" };
                _connected = true;
                _receiver = new Thread(() => Receive(reader)) { IsBackground = true, Name = "LLRPComm receiver" };
                _receiver.Start();
                RaiseReaderEvent(new ConnectionAttemptEvent(ConnectionAttemptStatusType.Success));
            }
            catch (Exception)
            {
                client.Close();
            }
        }

        public void Disconnect()
        {
            _connected = false;
            _started = null;
            _client?.Close();
            _client = null;
            if (_receiver != null && _receiver != Thread.CurrentThread) _receiver.Join(ReplyTimeoutMs);
            _receiver = null;
            _roSpecs.Clear();
        }

        /// <summary>A PING round trip to the reader; the version is LLRP 1.0.1 (1), and 1.1 (2) is supported.</summary>
        public bool GetSupportedVersion(out ushort currentVersion, out ushort supportedVersion)
        {
            currentVersion = 1;
            supportedVersion = 2;
            return Request("PING") == "OK";
        }

        public bool ResetToFactoryDefaults()
        {
            _roSpecs.Clear();
            return StopStarted() && Request("STOP") == "OK";
        }

        public bool EnableEventsAndReports() => IsConnected;

        public bool DeleteAccessSpec(uint accessSpecId) => IsConnected;

        public bool AddROSpec(ROSpec spec)
        {
            if (!IsConnected || _roSpecs.ContainsKey(spec.ROSpecID)) return false;
            _roSpecs[spec.ROSpecID] = spec;
            return true;
        }

        /// <summary>ID 0 deletes every ROSpec; a started one is stopped first.</summary>
        public bool DeleteROSpec(uint roSpecId)
        {
            if (!IsConnected) return false;
            ROSpec started = _started;
            if (started != null && (roSpecId == 0 || roSpecId == started.ROSpecID) && !StopStarted()) return false;
            if (roSpecId == 0) _roSpecs.Clear();
            else if (!_roSpecs.Remove(roSpecId)) return false;
            return true;
        }

        /// <summary>Enables the ROSpec; one with an Immediate start trigger starts at once on the reader.</summary>
        public bool EnableROSpec(uint roSpecId)
        {
            if (!IsConnected || !_roSpecs.TryGetValue(roSpecId, out ROSpec spec)) return false;
            spec.CurrentState = ROSpecState.Inactive;
            var boundary = Find<ROBoundarySpec>(spec).FirstOrDefault();
            if (boundary?.ROSpecStartTrigger?.ROSpecStartTriggerType != ROSpecStartTriggerType.Immediate) return true;

            var ais = Find<AISpec>(spec).ToList();
            if (!Find<AntennaConfiguration>(spec).All(ApplyAntennaConfiguration)) return false;
            string antennas = string.Join(",", ais.SelectMany(a => a.AntennaIDs).Distinct());
            if (Request("START " + antennas) != "OK") return false;
            spec.CurrentState = ROSpecState.Active;
            _started = spec;
            RaiseReaderEvent(new ROSpecEvent(ROSpecEventType.Start_Of_ROSpec, roSpecId));
            return true;
        }

        public bool DisableROSpec(uint roSpecId)
        {
            if (!IsConnected || !_roSpecs.TryGetValue(roSpecId, out ROSpec spec)) return false;
            if (_started == spec && !StopStarted()) return false;
            spec.CurrentState = ROSpecState.Disabled;
            return true;
        }

        public bool GetReaderCapabilities(GetReaderCapabilitiesRequestedData requested, out List<Parameter> parameters)
        {
            parameters = new List<Parameter>();
            if (!IsConnected) return false;
            var general = new GeneralDeviceCapabilities
            {
                DeviceManufacturerName = uint.Parse(Identity("maker", "0"), CultureInfo.InvariantCulture),
                ModelName = uint.Parse(Identity("model", "0"), CultureInfo.InvariantCulture),
                ReaderFirmwareVersion = Identity("firmware", ""),
                MaxNumberOfAntennaSupported = ushort.Parse(Identity("antennas", "1"), CultureInfo.InvariantCulture)
            };
            // The stand-in reader has one receive sensitivity: its full sensitivity, index 1.
            general.SubParameters.Add(new ReceiveSensitivityTableEntry(1, 0));
            var band = new UHFBandCapabilities();
            for (int i = 0; i < _powerTable.Count; i++)
                band.SubParameters.Add(new TransmitPowerLevelTableEntry((ushort)(i + 1), (short)Math.Round(_powerTable[i] * 100)));
            var regulatory = new RegulatoryCapabilities();
            regulatory.SubParameters.Add(band);
            parameters.Add(general);
            parameters.Add(regulatory);
            parameters.Add(new ImpinjDetailedVersion(Identity("model", ""), Identity("serial", ""), Identity("firmware", "")));
            return true;
        }

        public bool GetReaderConfig(GetReaderConfigRequestedData requested, out List<Parameter> parameters)
        {
            parameters = new List<Parameter>();
            if (!IsConnected) return false;
            string id = Identity("id", "");
            byte[] idBytes = Enumerable.Range(0, id.Length / 2).Select(i => Convert.ToByte(id.Substring(i * 2, 2), 16)).ToArray();
            parameters.Add(new Identification(IdentificationType.MAC_EUI64, idBytes));
            return true;
        }

        public void SendMessage(Message message, out Message response) => SendMessage(message, out response, out _);

        /// <summary>The response is Nothing when the reader is not connected (as on a timeout).</summary>
        public void SendMessage(Message message, out Message response, out ERROR_MESSAGE errorMessage)
        {
            response = null;
            errorMessage = null;
            if (!IsConnected) return;
            var success = new LLRPStatus(StatusCode.M_Success);
            switch (message)
            {
                case IMPINJ_ENABLE_EXTENSIONS _:
                    response = new IMPINJ_ENABLE_EXTENSIONS_RESPONSE(success);
                    break;
                case SET_READER_CONFIG config:
                    bool applied = config.SubParameters.OfType<AntennaConfiguration>().All(ApplyAntennaConfiguration);
                    response = new SET_READER_CONFIG_RESPONSE(applied ? success
                        : new LLRPStatus(StatusCode.M_FieldError, "transmit power index not in the reader's table"));
                    break;
                default:
                    response = errorMessage = new ERROR_MESSAGE(new LLRPStatus(StatusCode.R_DeviceError, "unsupported message " + message.GetType().Name));
                    break;
            }
        }

        // ------------------------------------------------------------ helpers
        private string Identity(string key, string fallback) => _identity.TryGetValue(key, out string v) ? v : fallback;

        private void BuildPowerTable()
        {
            _powerTable.Clear();
            string[] range = Identity("power", "10..30").Split(new[] { ".." }, StringSplitOptions.None);
            double min = double.Parse(range[0], CultureInfo.InvariantCulture), max = double.Parse(range[1], CultureInfo.InvariantCulture);
            for (double p = min; p <= max + 1e-9; p += PowerStep_dBm) _powerTable.Add(p);
        }

        /// <summary>Sends the power of the configuration's transmitter to its antenna (0: every antenna).</summary>
        private bool ApplyAntennaConfiguration(AntennaConfiguration config)
        {
            foreach (RFTransmitter tx in config.RFTransmitter)
            {
                if (tx.TransmitPower < 1 || tx.TransmitPower > _powerTable.Count) return false;
                string dBm = _powerTable[tx.TransmitPower - 1].ToString("0.00", CultureInfo.InvariantCulture);
                if (Request($"POWER {config.AntennaId} {dBm}") != "OK") return false;
            }
            return true;
        }

        private bool StopStarted()
        {
            ROSpec started = _started;
            if (started == null) return true;
            _started = null;
            started.CurrentState = ROSpecState.Inactive;
            bool ok = Request("STOP") == "OK";
            RaiseReaderEvent(new ROSpecEvent(ROSpecEventType.End_Of_ROSpec, started.ROSpecID));
            return ok;
        }

        /// <summary>One command line to the reader and its reply line, or null when none comes in time.</summary>
        private string Request(string line)
        {
            lock (_requestLock)
            {
                if (!IsConnected) return null;
                while (_replies.TryTake(out _)) { }
                try { _writer.WriteLine(line); }
                catch (Exception) { _connected = false; return null; }
                return _replies.TryTake(out string reply, ReplyTimeoutMs) ? reply : null;
            }
        }

        private void Receive(StreamReader reader)
        {
            try
            {
                string line;
                while (_connected && (line = reader.ReadLine()) != null)
                {
                    if (line.StartsWith("TAG ")) OnTagLine(line);
                    else if (line == "KEEPALIVE") OnKeepAlive?.Invoke(this);
                    else _replies.Add(line);
                }
            }
            catch (Exception) { }
            _connected = false;
        }

        private void OnTagLine(string line)
        {
            ROSpec spec = _started;
            if (spec == null) return;
            string[] f = line.Split(' ');
            var trd = new TagReportData();
            ushort[] epc = Words(f[3]);
            trd.SubParameters.Add(epc.Length == 6 ? (Parameter)new EPC96(epc) : new EPCData(epc));
            var content = Find<TagReportContentSelector>(spec).FirstOrDefault();
            if (Find<C1G2EPCMemorySelector>(spec).Any(s => s.EnablePCBits)) trd.SubParameters.Add(new C1G2PC(Words(f[2])[0]));
            if (content != null && content.EnableAntennaID) trd.SubParameters.Add(new AntennaID(ushort.Parse(f[1], CultureInfo.InvariantCulture)));
            if (f.Length > 4 && Find<ImpinjEnableSerializedTID>(spec).Any(t => t.SerializedTIDMode == ImpinjSerializedTIDMode.Enabled))
                trd.SubParameters.Add(new ImpinjSerializedTID(Words(f[4])));
            var report = new RO_ACCESS_REPORT();
            report.TagReportData.Add(trd);
            OnRoAccessReportReceived?.Invoke(this, report);
        }

        private void RaiseReaderEvent(Parameter evt) => OnReaderEventNotification?.Invoke(this, new ReaderEventNotificationData(evt));

        private static ushort[] Words(string hex) =>
            Enumerable.Range(0, hex.Length / 4).Select(i => Convert.ToUInt16(hex.Substring(i * 4, 4), 16)).ToArray();

        private static IEnumerable<T> Find<T>(Parameter p) where T : Parameter
        {
            var children = p.SubParameters.AsEnumerable();
            if (p is AntennaConfiguration ac) children = children.Concat(ac.AirProtocolInventoryCommandSettings);
            if (p is ROBoundarySpec rb) children = children.Concat(new Parameter[] { rb.ROSpecStartTrigger, rb.ROSpecStopTrigger }.Where(x => x != null));
            foreach (Parameter child in children)
            {
                if (child is T t) yield return t;
                foreach (T inner in Find<T>(child)) yield return inner;
            }
        }
    }
}
