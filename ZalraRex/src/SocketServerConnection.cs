using System;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ZalraRex
{
    /// <summary>
    /// The server end of a TCP link: Connect listens on the address and port and serves one client
    /// at a time on its own thread; Send answers the client now connected. IsConnected is true while
    /// listening.
    /// </summary>
    public class SocketServerConnection : ByteStreamConnection
    {
        private string _address;
        private int _port;
        private TcpListener _listener;
        private TcpClient _client;

        public SocketServerConnection(string Name, string EOT)
            : base(Name, EOT)
        {
        }

        public void Init(string address, int port)
        {
            _address = address;
            _port = port;
        }

        public override string ConnectionName
        {
            get { return string.Format("{0}:{1}", _address, _port); }
        }

        /// <summary>
        /// Returns false, after tracing, when the port can't be listened on.
        /// </summary>
        public override bool Connect()
        {
            try
            {
                _listener = new TcpListener(IPAddress.Parse(_address), _port);
                _listener.Start();
                _isConnected = true;
                new Thread(Serve) { IsBackground = true, Name = Name }.Start(_listener);
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Could not listen on {0}: {1}", ConnectionName, ex.Message), TraceLevel.Error, Name);
                _isConnected = false;
            }
            return _isConnected;
        }

        public override void Disconnect()
        {
            _isConnected = false;
            if (_listener != null)
            {
                _listener.Stop();
            }
            if (_client != null)
            {
                _client.Close();
            }
        }

        public override void Send(string Data)
        {
            StreamText.Write(() => _client.GetStream(), Encoding.UTF8, Data + (DoAppendEOT ? EndOfTransmission : string.Empty), Name);
        }

        private void Serve(object listener)
        {
            try
            {
                while (true)
                {
                    TcpClient client = ((TcpListener)listener).AcceptTcpClient();
                    ClearInputBuffer();
                    _client = client;
                    StreamText.Read(client.GetStream(), Encoding.UTF8, _receivedBuffer, () => EndOfTransmission, OnDataReceived, () => true, Name);
                    client.Close();
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Stopped listening: " + ex.Message, TraceLevel.Verbose, Name);
            }
        }
    }
}
