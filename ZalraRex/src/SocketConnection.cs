using System;
using System.Diagnostics;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ZalraRex
{
    /// <summary>
    /// A TCP client link: Connect opens the socket and reads on its own thread; each message cut at
    /// EndOfTransmission raises DataReceivedEvent.
    /// </summary>
    public class SocketConnection : ByteStreamConnection
    {
        private string _ipAddress;
        private int _port;
        private TcpClient _client;
        private NetworkStream _stream;

        public SocketConnection(string Name, string EOT)
            : base(Name, EOT)
        {
        }

        public void Init(string ipAddress, int port)
        {
            _ipAddress = ipAddress;
            _port = port;
        }

        public override string ConnectionName
        {
            get { return string.Format("{0}:{1}", _ipAddress, _port); }
        }

        /// <summary>
        /// Returns false, after tracing, when the server can't be reached.
        /// </summary>
        public override bool Connect()
        {
            try
            {
                _client = new TcpClient();
                _client.Connect(_ipAddress, _port);
                _stream = _client.GetStream();
                ClearInputBuffer();
                _isConnected = true;
                new Thread(ReadLoop) { IsBackground = true, Name = Name }.Start(_stream);
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Could not connect to {0}: {1}", ConnectionName, ex.Message), TraceLevel.Error, Name);
                _isConnected = false;
            }
            return _isConnected;
        }

        public override void Disconnect()
        {
            _isConnected = false;
            if (_client != null)
            {
                _client.Close();
            }
        }

        public override void Send(string Data)
        {
            StreamText.Write(() => _stream, Encoding.UTF8, Data + (DoAppendEOT ? EndOfTransmission : string.Empty), Name);
        }

        private void ReadLoop(object stream)
        {
            StreamText.Read((NetworkStream)stream, Encoding.UTF8, _receivedBuffer, () => EndOfTransmission, OnDataReceived, () => true, Name);
            // A later Connect may already have opened a new stream.
            if (stream == _stream)
            {
                _isConnected = false;
            }
        }
    }
}
