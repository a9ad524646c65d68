using System;
using System.Diagnostics;
using System.IO.Ports;
using System.Text;
using System.Threading;

namespace ZalraRex
{
    /// <summary>
    /// A serial port link: Connect opens the port and reads on its own thread (Mono's
    /// SerialPort.DataReceived does not fire on Linux); each message cut at EndOfTransmission raises
    /// DataReceivedEvent.
    /// </summary>
    public class SerialPortConnection : ByteStreamConnection
    {
        /// <summary>
        /// How often the read thread looks whether the port was closed.
        /// </summary>
        private const int READ_TIMEOUT_MS = 500;

        private SerialPort _port = new SerialPort();

        public SerialPortConnection(string Name, string EOT)
            : base(Name, EOT)
        {
        }

        public void Init(string PortName, int BaudRate, Parity Parity, int DataBits, StopBits StopBits)
        {
            _port.PortName = PortName;
            _port.BaudRate = BaudRate;
            _port.Parity = Parity;
            _port.DataBits = DataBits;
            _port.StopBits = StopBits;
        }

        /// <summary>
        /// AppendEOT sets DoAppendEOT; PortEncoding is used both ways.
        /// </summary>
        public void Init(string PortName, int BaudRate, Parity Parity, int DataBits, StopBits StopBits, bool AppendEOT, Encoding PortEncoding)
        {
            Init(PortName, BaudRate, Parity, DataBits, StopBits);
            DoAppendEOT = AppendEOT;
            _port.Encoding = PortEncoding;
        }

        public override string ConnectionName
        {
            get { return _port.PortName; }
        }

        /// <summary>
        /// Returns false, after tracing, when the port can't be opened.
        /// </summary>
        public override bool Connect()
        {
            try
            {
                _port.ReadTimeout = READ_TIMEOUT_MS;
                _port.Open();
                ClearInputBuffer();
                _isConnected = true;
                new Thread(ReadLoop) { IsBackground = true, Name = Name }.Start();
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Could not open {0}: {1}", ConnectionName, ex.Message), TraceLevel.Error, Name);
                _isConnected = false;
            }
            return _isConnected;
        }

        public override void Disconnect()
        {
            _isConnected = false;
            _port.Close();
        }

        public override void Send(string Data)
        {
            StreamText.Write(() => _port.BaseStream, _port.Encoding, Data + (DoAppendEOT ? EndOfTransmission : string.Empty), Name);
        }

        private void ReadLoop()
        {
            StreamText.Read(_port.BaseStream, _port.Encoding, _receivedBuffer, () => EndOfTransmission, OnDataReceived, () => _isConnected, Name);
            _isConnected = false;
        }
    }
}
