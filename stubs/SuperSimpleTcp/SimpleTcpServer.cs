// Stand-in for SuperSimpleTcp.SimpleTcpServer (a TCP server library not served here): a real
// TcpListener server that accepts clients, reports connects, disconnects and received data, and
// sends text to one client named by its "ip:port".
using System;
using System.Collections.Concurrent;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SuperSimpleTcp
{
    public class ConnectionEventArgs : EventArgs
    {
        public ConnectionEventArgs(string ipPort) { IpPort = ipPort; }

        public string IpPort { get; }
    }

    public class DataReceivedEventArgs : EventArgs
    {
        public DataReceivedEventArgs(string ipPort, byte[] data)
        {
            IpPort = ipPort;
            Data = data;
        }

        public string IpPort { get; }
        public byte[] Data { get; }
    }

    public class SimpleTcpServerEvents
    {
        public event EventHandler<ConnectionEventArgs> ClientConnected;
        public event EventHandler<ConnectionEventArgs> ClientDisconnected;
        public event EventHandler<DataReceivedEventArgs> DataReceived;

        internal void OnConnected(object sender, string ipPort) => ClientConnected?.Invoke(sender, new ConnectionEventArgs(ipPort));
        internal void OnDisconnected(object sender, string ipPort) => ClientDisconnected?.Invoke(sender, new ConnectionEventArgs(ipPort));
        internal void OnData(object sender, string ipPort, byte[] data) => DataReceived?.Invoke(sender, new DataReceivedEventArgs(ipPort, data));
    }

    public class SimpleTcpServer
    {
        private readonly IPEndPoint _endPoint;
        private readonly ConcurrentDictionary<string, TcpClient> _clients = new ConcurrentDictionary<string, TcpClient>();
        private TcpListener _listener;

        /// <param name="ipPort">"address:port" to listen on.</param>
        public SimpleTcpServer(string ipPort)
        {
            int colon = ipPort.LastIndexOf(':');
            _endPoint = new IPEndPoint(IPAddress.Parse(ipPort.Substring(0, colon)), int.Parse(ipPort.Substring(colon + 1)));
        }

        public SimpleTcpServerEvents Events { get; } = new SimpleTcpServerEvents();

        public bool IsListening { get; private set; }

        public void Start()
        {
            if (IsListening) throw new InvalidOperationException("Server is already running.");
            _listener = new TcpListener(_endPoint);
            _listener.Start();
            IsListening = true;
            new Thread(AcceptLoop) { IsBackground = true, Name = "SimpleTcpServer accept" }.Start(_listener);
        }

        public void Stop()
        {
            IsListening = false;
            _listener?.Stop();
            foreach (string ipPort in _clients.Keys) Drop(ipPort);
        }

        public void Send(string ipPort, string data)
        {
            if (!_clients.TryGetValue(ipPort, out TcpClient client)) throw new ArgumentException("Client is not connected: " + ipPort);
            byte[] bytes = Encoding.UTF8.GetBytes(data);
            try
            {
                client.GetStream().Write(bytes, 0, bytes.Length);
            }
            catch (Exception ex) when (ex is System.IO.IOException || ex is ObjectDisposedException || ex is InvalidOperationException)
            {
                Drop(ipPort);
            }
        }

        private void AcceptLoop(object state)
        {
            TcpListener listener = (TcpListener)state;
            while (IsListening)
            {
                TcpClient client;
                try
                {
                    client = listener.AcceptTcpClient();
                }
                catch (Exception ex) when (ex is SocketException || ex is ObjectDisposedException || ex is InvalidOperationException)
                {
                    return;
                }
                string ipPort = client.Client.RemoteEndPoint.ToString();
                _clients[ipPort] = client;
                Events.OnConnected(this, ipPort);
                new Thread(() => ReadLoop(ipPort, client)) { IsBackground = true, Name = "SimpleTcpServer " + ipPort }.Start();
            }
        }

        private void ReadLoop(string ipPort, TcpClient client)
        {
            byte[] buffer = new byte[4096];
            try
            {
                NetworkStream stream = client.GetStream();
                int read;
                while ((read = stream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    byte[] data = new byte[read];
                    Array.Copy(buffer, data, read);
                    Events.OnData(this, ipPort, data);
                }
            }
            catch (Exception ex) when (ex is System.IO.IOException || ex is ObjectDisposedException || ex is InvalidOperationException)
            {
            }
            Drop(ipPort);
        }

        private void Drop(string ipPort)
        {
            if (!_clients.TryRemove(ipPort, out TcpClient client)) return;
            client.Close();
            Events.OnDisconnected(this, ipPort);
        }
    }
}
