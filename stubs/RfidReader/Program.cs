// Stand-in for the RFID reader device (a fixed UHF reader spoken to over LLRP by part 006). It is not a
// real reader: it listens on 127.0.0.1 (default port 5084), gives its identity (serial, id, model),
// antenna count and power range, prints the antenna power it is asked for, and while inventory is
// started reports every tag in its field. The user puts tags in and takes them out:
//   typed lines:   add <PC hex> <EPC hex> [antenna] [TID hex] | remove <EPC hex> | clear | list
//   or a file (--file PATH) listing the tags in the field, one "<PC hex> <EPC hex> [antenna] [TID hex]" a line.
// The wire to the LLRP library stand-in (stubs/RenleTro/LLRP/LLRPComm.cs) is plain text lines.
// Start: mono RfidReader.exe [--port 5084] [--serial S] [--id HEX] [--model N] [--antennas N]
//        [--power MIN..MAX] [--interval MS] [--file PATH]
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace RfidReader
{
    public class TagInField
    {
        public string PC, EPC, TID;
        public int Antenna;
    }

    public class ReaderServer : IDisposable
    {
        private readonly Dictionary<string, TagInField> _field = new Dictionary<string, TagInField>();
        private readonly Dictionary<int, double> _power = new Dictionary<int, double>();
        private readonly TcpListener _listener;
        private int _tidSerial;
        private volatile bool _stopped;

        public string Serial = "SR-100001", Id = "001625100A01", Firmware = "5.12.0";
        public uint Maker = 25882, Model = 2001002;
        public int Antennas = 4, ReadIntervalMs = 200;
        public double MinPower = 10.0, MaxPower = 32.5;
        public TextWriter Out = TextWriter.Null;

        public ReaderServer(int port) { _listener = new TcpListener(IPAddress.Loopback, port); }

        public int Port => ((IPEndPoint)_listener.LocalEndpoint).Port;

        public string IdentityLine => string.Format(CultureInfo.InvariantCulture,
            "READER serial={0} id={1} model={2} maker={3} firmware={4} antennas={5} power={6:0.00}..{7:0.00}",
            Serial, Id, Model, Maker, Firmware, Antennas, MinPower, MaxPower);

        /// <summary>The last power (dBm) asked for the antenna, or NaN when none was.</summary>
        public double AskedPower(int antenna) { lock (_power) return _power.TryGetValue(antenna, out double p) ? p : double.NaN; }

        public void Start()
        {
            _listener.Start();
            new Thread(AcceptLoop) { IsBackground = true, Name = "reader accept" }.Start();
        }

        public void Dispose()
        {
            _stopped = true;
            _listener.Stop();
        }

        /// <summary>One user line (add, remove, clear, list); returns what to show.</summary>
        public string Command(string line)
        {
            string[] f = (line ?? "").Trim().Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            if (f.Length == 0) return "";
            lock (_field)
            {
                switch (f[0].ToLowerInvariant())
                {
                    case "add" when f.Length >= 3 && IsHex(f[1]) && IsHex(f[2]):
                        var tag = new TagInField
                        {
                            PC = f[1].ToUpperInvariant(), EPC = f[2].ToUpperInvariant(),
                            Antenna = f.Length > 3 ? int.Parse(f[3], CultureInfo.InvariantCulture) : 1,
                            TID = f.Length > 4 && IsHex(f[4]) ? f[4].ToUpperInvariant()
                                : _field.TryGetValue(f[2].ToUpperInvariant(), out TagInField known) ? known.TID
                                : "E2801160" + (++_tidSerial).ToString("X16", CultureInfo.InvariantCulture)
                        };
                        _field[tag.EPC] = tag;
                        return $"in field: {tag.PC} {tag.EPC} antenna {tag.Antenna} TID {tag.TID}";
                    case "remove" when f.Length >= 2:
                        return _field.Remove(f[1].ToUpperInvariant()) ? "taken out: " + f[1] : "not in field: " + f[1];
                    case "clear":
                        _field.Clear();
                        return "field cleared";
                    case "list":
                        return string.Join(Environment.NewLine, _field.Values.Select(t => $"{t.PC} {t.EPC} antenna {t.Antenna} TID {t.TID}"));
                    default:
                        return "commands: add <PC hex> <EPC hex> [antenna] [TID hex] | remove <EPC hex> | clear | list";
                }
            }
        }

        /// <summary>Makes the field what the file lists, whenever the file changes.</summary>
        public void WatchFile(string path)
        {
            new Thread(() =>
            {
                DateTime seen = DateTime.MinValue;
                while (!_stopped)
                {
                    DateTime written = File.Exists(path) ? File.GetLastWriteTimeUtc(path) : DateTime.MinValue;
                    if (written != seen)
                    {
                        seen = written;
                        string[] lines = written == DateTime.MinValue ? new string[0] : File.ReadAllLines(path);
                        lock (_field)
                        {
                            var listed = new List<string>();
                            foreach (string l in lines.Where(l => l.Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Length >= 2))
                            {
                                Out.WriteLine(Command("add " + l));
                                listed.Add(l.Split((char[])null, StringSplitOptions.RemoveEmptyEntries)[1].ToUpperInvariant());
                            }
                            foreach (string epc in _field.Keys.Except(listed).ToList()) Out.WriteLine(Command("remove " + epc));
                        }
                    }
                    Thread.Sleep(500);
                }
            }) { IsBackground = true, Name = "reader file" }.Start();
        }

        private static bool IsHex(string s) => s.Length > 0 && s.All(Uri.IsHexDigit);

        private void AcceptLoop()
        {
            while (!_stopped)
            {
                TcpClient client;
                try { client = _listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                new Thread(() => Serve(client)) { IsBackground = true, Name = "reader client" }.Start();
            }
        }

        /// <summary>One LLRP client: its command lines are answered, and while started the tags are reported.</summary>
        private void Serve(TcpClient client)
        {
            Out.WriteLine("client connected");
            var reader = new StreamReader(client.GetStream());
            var writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\n" };
            int[] started = null;
            var reporter = new Timer(_ =>
            {
                int[] ants = started;
                if (ants == null) return;
                TagInField[] tags;
                lock (_field) tags = _field.Values.Where(t => ants.Contains(t.Antenna)).ToArray();
                try { lock (writer) foreach (TagInField t in tags) writer.WriteLine($"TAG {t.Antenna} {t.PC} {t.EPC} {t.TID}"); }
                catch (Exception) { }
            }, null, ReadIntervalMs, ReadIntervalMs);
            try
            {
                lock (writer) writer.WriteLine(IdentityLine);
                string line;
                while (!_stopped && (line = reader.ReadLine()) != null)
                {
                    string[] f = line.Split(' ');
                    string reply = "OK";
                    switch (f[0])
                    {
                        case "POWER" when f.Length == 3:
                            int ant = int.Parse(f[1], CultureInfo.InvariantCulture);
                            double dBm = double.Parse(f[2], CultureInfo.InvariantCulture);
                            lock (_power) foreach (int a in ant == 0 ? Enumerable.Range(1, Antennas) : new[] { ant }) _power[a] = dBm;
                            Out.WriteLine($"power asked: antenna {(ant == 0 ? "all" : f[1])} {f[2]} dBm");
                            break;
                        case "START":
                            started = (f.Length > 1 ? f[1] : "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                                .Select(a => int.Parse(a, CultureInfo.InvariantCulture)).ToArray();
                            Out.WriteLine("inventory started on antennas " + string.Join(",", started));
                            break;
                        case "STOP":
                            if (started != null) Out.WriteLine("inventory stopped");
                            started = null;
                            break;
                        case "PING":
                            break;
                        default:
                            reply = "ERR unknown command " + f[0];
                            break;
                    }
                    lock (writer) writer.WriteLine(reply);
                }
            }
            catch (Exception) { }
            reporter.Dispose();
            client.Close();
            Out.WriteLine("client disconnected");
        }
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            var opt = new Dictionary<string, string>();
            for (int i = 0; i + 1 < args.Length; i += 2) opt[args[i].TrimStart('-').ToLowerInvariant()] = args[i + 1];
            string Opt(string key, string fallback) => opt.TryGetValue(key, out string v) ? v : fallback;

            var server = new ReaderServer(int.Parse(Opt("port", "5084"), CultureInfo.InvariantCulture)) { Out = Console.Out };
            server.Serial = Opt("serial", server.Serial);
            server.Id = Opt("id", server.Id);
            server.Model = uint.Parse(Opt("model", server.Model.ToString(CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture);
            server.Antennas = int.Parse(Opt("antennas", server.Antennas.ToString(CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture);
            server.ReadIntervalMs = int.Parse(Opt("interval", server.ReadIntervalMs.ToString(CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture);
            if (opt.TryGetValue("power", out string power))
            {
                string[] r = power.Split(new[] { ".." }, StringSplitOptions.None);
                server.MinPower = double.Parse(r[0], CultureInfo.InvariantCulture);
                server.MaxPower = double.Parse(r[1], CultureInfo.InvariantCulture);
            }
            server.Start();
            Console.WriteLine($"RFID reader stand-in on 127.0.0.1:{server.Port}: {server.IdentityLine}");
            Console.WriteLine(server.Command("help"));
            if (opt.TryGetValue("file", out string file)) server.WatchFile(file);

            string line;
            while ((line = Console.ReadLine()) != null) Console.WriteLine(server.Command(line));
            Thread.Sleep(Timeout.Infinite); // without a console (stdin closed) the reader keeps running
        }
    }
}
