/*
 * Wraps a socket client that sends ASCII text and queues received text for a consumer. Connect
 * resolves a host or address, opens a new socket, raises ConnectedEvent and starts an asynchronous
 * receive loop. Each received chunk is decoded, split into lines on a carriage return when line
 * mode is on, and placed on a ProducerConsumer that is read through ReceiveMessageQueue.
 * SendMessage allows one asynchronous send in flight at a time and queues the rest; OnSendData
 * starts the next queued message when the previous send completes. Errors in the callbacks are
 * traced and raised through ErrorEvent instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net;
using System.Net.Sockets;

namespace ZalraRex
{

    /// <summary>
    /// This class encapsulates Socket communications and
    /// exposes properties and methods for raw ASCII communications.
    /// Custom send levels and automatic acknowledgment are not included.
    /// </summary>
    public class SocketClient
    {
        protected System.Threading.ManualResetEvent _mre = new System.Threading.ManualResetEvent(false);
        private Socket _socket;
        private byte[] _inBuffer;
        private Queue<string> _msgSendQueue;
        /// <summary>
        /// True when no send is in flight; it is read and written under _sendLock, together with
        /// _msgSendQueue.
        /// </summary>
        private bool _clearToSend;
        private readonly object _sendLock = new object();
        /// <summary>
        /// Text after the last end-of-line character of earlier chunks, waiting for the rest of its
        /// line; reset on every connect.
        /// </summary>
        private string _partialLine = string.Empty;
        private int _packetSize = 4096;
        private System.Text.ASCIIEncoding _ascii;
        private SocketType _socketType;
        private ProtocolType _protocolType;
        private AddressFamily _addressFamily;
        private bool _lineMode = true;
        /// <summary>
        /// Carriage return, the line separator in line mode.
        /// </summary>
        private char _eolChar = (char)0x0D;
        private string _name;
        private ProducerConsumer _msgReceiveQueue;
        public event Connected ConnectedEvent;        
        public event EnhancedEventHandler ErrorEvent;

        public SocketClient(string Name, AddressFamily addressFamily, SocketType socketType, ProtocolType protocolType)
        {
            _addressFamily = addressFamily;
            _socketType = socketType;
            _protocolType = protocolType;
            // The receive buffer holds _packetSize - 1 bytes, 4095 with the default size, so one
            // receive returns at most that many bytes.
            _inBuffer = new byte[_packetSize - 1];
            _ascii = new System.Text.ASCIIEncoding();
            _msgSendQueue = new Queue<string>();
            _clearToSend = true;
            _name = Name;
            _msgReceiveQueue = new ProducerConsumer();
        }

        /// <summary>
        /// Resolution errors are rethrown as TraceException carrying the host text; connection
        /// errors come from the endpoint overload.
        /// </summary>
        public void Connect(string hostNameOrAddress, int port)
        {
            IPAddress ipAddress;
            try
            {
                // The first address of the client's address family is used, else the first address returned.
                IPAddress[] addresses = Dns.GetHostEntry(hostNameOrAddress).AddressList;
                ipAddress = addresses.FirstOrDefault(a => a.AddressFamily == _addressFamily) ?? addresses[0];
            }
            catch (Exception e)
            {
                throw new TraceException(_name, string.Format("Could not resolve Host name or Address: {0}.  Details: {1}", hostNameOrAddress, e.Message));
            }
            Connect(ipAddress, port);
        }

        public void Connect(IPAddress serverAddress, int port)
        {
            IPEndPoint ipEndPoint = new IPEndPoint(serverAddress, port);
            Connect(ipEndPoint);
        }

        /// <summary>
        /// Creates a new socket on every call and clears any leftover partial line, so text from an
        /// earlier connection is not joined to the new one. ConnectedEvent(true) is raised before
        /// the first BeginReceive. Any failure, including one thrown by an event handler, is
        /// rethrown as TraceException naming the port and address.
        /// </summary>
        public void Connect(IPEndPoint endPoint)
        {
            try
            {
                _socket = new Socket(_addressFamily, _socketType, _protocolType);
                _partialLine = string.Empty;
                _socket.Connect(endPoint);


                if (IsConnected() && ConnectedEvent != null)
                {
                    ConnectedEvent.Invoke(true);                    
                }
                _socket.BeginReceive(_inBuffer, 0, _inBuffer.Length, SocketFlags.None, new AsyncCallback(OnReceivedData), _socket);
            }
            catch (Exception e)
            {
                throw new TraceException(_name, string.Format("Could not connect to server on Port {0} at Address {1}.  Details: {2}", endPoint.Port, endPoint.Address, e.Message));
            }
        }

        /// <summary>
        /// Called when data is received from the server.
        /// </summary>
        /// <param name="ar"></param>
        private void OnReceivedData(IAsyncResult ar)
        {
            try
            {
                Socket sock = (Socket)ar.AsyncState;
                // EndReceive returns 0 when the remote side has closed the connection, which is
                // handled by the else branch below.
                int receivedSize = sock.EndReceive(ar);
                if (receivedSize > 0)
                {
                    string result = System.Text.Encoding.ASCII.GetString(_inBuffer, 0, receivedSize);
                    char[] c = new char[]{(char)0x00};
                    // Trailing NUL characters are dropped, so a 4-byte chunk reading OK followed
                    // by two NUL characters becomes OK. ASCII decoding yields one character per
                    // byte, so the Math.Min bound is the trimmed length.
                    result = result.Substring(0, Math.Min(result.TrimEnd(c).Length, receivedSize));


                    if (_lineMode)
                    {
                        //split line on _eolChar
                        char[] split = new char[] {_eolChar};
                        // Lines are split on the end-of-line character with empty pieces skipped,
                        // and each piece is trimmed before it is queued. Text after the last
                        // end-of-line character is held until the rest of its line arrives.
                        string[] lines = (_partialLine + result).Split(split);
                        // Example: with AB pending, a chunk of C, carriage return, D splits into
                        // ABC and D. ABC is queued and D becomes the new pending text. A chunk
                        // ending in a carriage return leaves an empty last piece, so nothing is
                        // held.
                        _partialLine = lines[lines.Length - 1];
                        for (int i = 0; i < lines.Length - 1; i++)
                        {
                            if (lines[i].Length > 0)
                            {
                                _msgReceiveQueue.Produce(lines[i].Trim());
                            }
                        }
                    }
                    else
                    {
                        // Outside line mode each chunk is queued as received, so one message may
                        // span several chunks or share one.
                        _msgReceiveQueue.Produce(result);
                    }                    

                    //restart receive operation for next packet
                    sock.BeginReceive(_inBuffer, 0, _inBuffer.Length, SocketFlags.None, new AsyncCallback(OnReceivedData), sock);
                }
                else
                {
                    // Zero bytes ends the loop: no further receive is started, and Close runs,
                    // shutting down the socket if it still reports connected.
                    Close();
                }
            }
            catch (Exception e)
            {
                // The endpoint text is empty when Close has already released the socket.
                string errorText = string.Format("Error receiving data from server {0}.  Details: {1}", RemoteEndPointText(), e.Message);

                // Receive errors are traced and reported, and the receive loop is not restarted
                // from here.
                new TraceEntry(errorText, System.Diagnostics.TraceLevel.Error, _name);
                if (ErrorEvent != null)
                {
                    ErrorEvent(new ErrorEventArgs(_name, errorText));
                }
            }
        }

        /// <summary>
        /// Sends data to server.
        /// </summary>
        /// <param name="data">Data to send</param>
        private void Send(string data)
        {
            try
            {
                // Both callers hold _sendLock when they call Send, and _clearToSend is already
                // false. If BeginSend throws, the catch sets it back to true so the next
                // SendMessage sends at once.
                byte[] binaryData = _ascii.GetBytes(data);
                _socket.BeginSend(binaryData, 0, binaryData.Length, SocketFlags.None, new AsyncCallback(OnSendData), _socket);
            }
            catch (Exception e)
            {
                _clearToSend = true;
                string errorText = string.Format("Error Sending data: {0} to server {1}.  Details: {2}", data, RemoteEndPointText(), e.Message);
                new TraceEntry(errorText, System.Diagnostics.TraceLevel.Error, _name);
                if (ErrorEvent != null)
                {
                    ErrorEvent(new ErrorEventArgs(_name, errorText));
                }
            }
        }

        /// <summary>
        /// Called after all data is sent to the server
        /// </summary>
        /// <param name="ar"></param>
        private void OnSendData(IAsyncResult ar)
        {
            try
            {
                Socket sock = (Socket)ar.AsyncState;
                // Completion of one send: under _sendLock the next queued message is started, or
                // the client is marked clear when the queue is empty, so at most one BeginSend is
                // outstanding.
                int sentSize = sock.EndSend(ar);
                lock (_sendLock)
                {
                    if (_msgSendQueue.Count > 0)
                    {
                        _clearToSend = false;
                        Send(_msgSendQueue.Dequeue());
                    }
                    else
                    {
                        _clearToSend = true;
                    }
                }
            }
            catch (Exception e)
            {
                lock (_sendLock)
                {
                    _clearToSend = true;
                }
                string errorText =  string.Format("Error finishing send data to server.  Details: {0}", e.Message);
                new TraceEntry(errorText, System.Diagnostics.TraceLevel.Error, _name);
                if (ErrorEvent != null)
                {
                    ErrorEvent(new ErrorEventArgs(_name, errorText));
                }
            }
        }

        /// <summary>
        /// If no send is in flight, the message is sent now; otherwise it waits in _msgSendQueue
        /// and OnSendData sends it in arrival order.
        /// </summary>
        public void SendMessage(string Message)
        {
            lock (_sendLock)
            {
                if (_clearToSend)
                {
                    _clearToSend = false;
                    Send(Message);
                }
                else
                {
                    // The queue is shared with the send callback thread and is only used under
                    // _sendLock.
                    _msgSendQueue.Enqueue(Message);
                }
            }
        }

        /// <summary>
        /// Reads _socket once into a local, so the null check and the RemoteEndPoint read use the
        /// same reference even if Close clears the field in between. Any exception yields an empty
        /// string.
        /// </summary>
        private string RemoteEndPointText()
        {
            Socket sock = _socket;
            try
            {
                return sock == null ? string.Empty : Convert.ToString(sock.RemoteEndPoint);
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Socket.Connected reflects the state as of the last I/O operation, so this can report
        /// true after the peer has gone, until a send or receive notices.
        /// </summary>
        public bool IsConnected()
        {
            if (_socket == null)
            {
                return false;
            }
            else
            {
                return _socket.Connected;
            }
        }

        /// <summary>
        /// Does nothing unless IsConnected is true. The socket field is cleared only when shutdown
        /// and close succeed, and ConnectedEvent(false) is raised whether or not they threw.
        /// </summary>
        public void Close()
        {
            if (IsConnected())
            {
                try
                {
                    _socket.Shutdown(SocketShutdown.Both);
                    _socket.Close();
                    _socket = null;
                }
                catch (Exception e)
                {
                    string errorText = string.Format("Error disconnecting from server {0}.  Details: {1}", _socket.RemoteEndPoint, e.Message);
                    new TraceEntry(errorText, System.Diagnostics.TraceLevel.Error, _name);
                    if (ErrorEvent != null)
                    {
                        ErrorEvent(new ErrorEventArgs(_name, errorText));
                    }
                    
                }
                if (ConnectedEvent != null)
                {
                    ConnectedEvent.Invoke(false);
                }
            }
        }

        /// <summary>
        /// Consumers call Consume on this queue to receive messages. It is the same instance for
        /// the life of the client, across reconnects.
        /// </summary>
        public ProducerConsumer ReceiveMessageQueue
        {
            get { return _msgReceiveQueue; }
        }
    }
}
