using System;
using System.IO.Ports;
using System.Timers;
using System.Text;
using System.Threading;
using System.Collections;

namespace ZalraRex
{
    /// <summary>
    /// Base for framed serial devices: it sends SOT+data+EOT, buffers replies, splits them on the
    /// receive EOT and hands each message to ProcessData.
    /// </summary>
    public abstract class SerialDevice
    {
        /// <summary>Raised when device error occurs</summary>
        public event EnhancedEventHandler SerialDeviceErrorEvent;

        /// <summary>Raised on device read timout</summary>
        public event EnhancedEventHandler SerialDeviceReadTimeoutEvent;

        /// <summary>Raised when data has been received</summary>
        public event EnhancedEventHandler DataReceivedEvent;

        /// <summary>Start of data Command to be sent to the device</summary>
        protected string _sendSOT = string.Empty;

        /// <summary>End of data command to be sent to the device</summary>
        protected string _sendEOT = string.Empty;

        /// <summary>Start of data from the device</summary>
        protected string _receiveSOT = string.Empty;
        
        /// <summary>End of data from the device</summary>
        protected string _receiveEOT = string.Empty;

        /// <summary>Internal Serial Port object</summary>
        protected SerialPort _port;

        /// <summary>Device name</summary>
        protected string _name;

        /// <summary>Internal timer object used with Read event</summary>
        protected System.Timers.Timer _tmrRead;

        /// <summary>Internal timeout object</summary>
        protected System.Timers.Timer _tmrTimeout;

        /// <summary>Returning data is build intenally.  Saves data.</summary>
        private StringBuilder _recievedB = new StringBuilder();

        /// <summary>Internal flag indicating init() has been called</summary>
        private bool _initialized;

        /// <summary>Should we use the command q</summary>
        protected bool _useCommandQ = false;

        /// <summary>Command Q</summary>
        protected ItemList<string> _commands = new ItemList<string>();

        /// <summary>Command Q</summary>
        protected Queue _commandQ;

        /// <summary>Coordinates access to the serial port</summary>
        protected ManualResetEvent _mrePortAccess = new ManualResetEvent(true);


        /// <summary>Finishes</summary>
        ~SerialDevice()
        {
            try
            {
                _tmrRead.Stop();
                _port.Close();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>Reads data from port</summary>
        private void ReadData()
        {
            try
            {
                // Only the buffered text up to and including the last EOT is taken; any trailing
                // partial message stays for the next read. For example, with EOT "\r", "A\rB\rC"
                // takes "A\rB\r" and leaves "C".
                if (_recievedB.Length == 0)
                    return;

                int i;
                string returningdata;
                lock (_recievedB)
                {
                    //find out if end of data has been received
                    i = _recievedB.ToString().LastIndexOf(_receiveEOT);
                    if (i < 0)
                        return;

                    returningdata = _recievedB.ToString();
                    i += _receiveEOT.Length;
                    _recievedB.Remove(0, i);
                }

                returningdata = returningdata.Substring(0, i);

                if (_port.Encoding != System.Text.Encoding.ASCII)
                    new TraceEntry("stripping from input: " + BitConverter.ToString(_port.Encoding.GetBytes(returningdata)), System.Diagnostics.TraceLevel.Info, _name);
                else
                    new TraceEntry("stripping from input: " + returningdata, System.Diagnostics.TraceLevel.Info, _name);

                //Get each message.  Sometimes more than one message can be in the _recievedB bufffer.
                int startingindex = 0;
                int endIndex = 0;
                string Command = string.Empty;
                // The loop stops when at most one character is left, so a trailing single
                // character is not parsed as a message.
                while (returningdata.Length > startingindex + 1)
                {
                    Command = string.Empty;
                    if (_useCommandQ)
                    {
                        lock (_commandQ.SyncRoot)
                        {
                            if (_commandQ.Count > 0)
                            {
                                // With the command queue on, each parsed message is paired with the
                                // oldest sent command in order; extra replies get an empty command.
                                Command = _commandQ.Dequeue().ToString();
                            }
                        }
                    }
                    endIndex = returningdata.IndexOf(_receiveEOT, startingindex) + _receiveEOT.Length;
                    if (_receiveSOT.Length > 0)
                    {
                        int startofitem = returningdata.LastIndexOf(_receiveSOT);
                        int nextEndIndex;
                        // When a start marker is set, the end index moves forward over further
                        // EOTs until it sits just before the last SOT, or until no EOT remains.
                        while (startofitem != endIndex + 1)
                        {
                            nextEndIndex = returningdata.IndexOf(_receiveEOT, endIndex) + _receiveEOT.Length;
                            if (nextEndIndex < _receiveEOT.Length)// no more ending codes found
                                break;
                            endIndex = nextEndIndex;
                        }

                    }
                    string result = returningdata.Substring(startingindex, endIndex - startingindex);

                    if (_receiveEOT.Length > 0)
                        result = result.Remove(result.LastIndexOf(_receiveEOT));

                    if (_receiveSOT.Length > 0)
                        result = result.Remove(result.IndexOf(_receiveSOT), _receiveSOT.Length);

                    startingindex = endIndex;

                    if (_port.Encoding != System.Text.Encoding.ASCII)
                        new TraceEntry("Returning parsed message: " + BitConverter.ToString(_port.Encoding.GetBytes(result)), System.Diagnostics.TraceLevel.Info, _name);
                    else
                        new TraceEntry("Returning parsed message: " + result, System.Diagnostics.TraceLevel.Info, _name);

                    // Any parsed message counts as a response and cancels the pending timeout.
                    _tmrTimeout.Stop();

                    ProcessData(true, result, Command);
                    if (DataReceivedEvent != null)
                        DataReceivedEvent(new EventParams(_name, result));
                }
            }
            catch (Exception e)
            {
                new TraceEntry("Error: " + e.Message, System.Diagnostics.TraceLevel.Error, _name);
                if (SerialDeviceErrorEvent != null)
                    SerialDeviceErrorEvent(new ErrorEventArgs(_name, "Error: " + e.Message));
            }
        }

        public string PortName
        {
            get { return _port.PortName; }
        }

        public ItemList<string> Commands
        {
            get { return _commands; }
        }

        public string DeviceName
        {
            get { return _name; }
        }

        public bool IsOpen
        {
            get { return _port.IsOpen; }
        }

        /// <summary>
        /// Init must have run first, since it creates the queue and timers used here.
        /// </summary>
        public void Connect()
        {
            if (!_initialized)
                throw new TraceException(_name, "Device is not initialized");

            _port.DataReceived += new SerialDataReceivedEventHandler(_port_DataReceived);
            _port.Open();
            _commandQ.Clear();

            _tmrRead.Elapsed += new ElapsedEventHandler(_tmrRead_Elapsed);
            _tmrTimeout.Elapsed += new ElapsedEventHandler(_tmrTimeout_Elapsed);
            GC.KeepAlive(_tmrRead);

            // Releases the port gate so the first SendData does not wait.
            _mrePortAccess.Set();
        }

        public void Connect(string PortName)
        {
            _port.PortName = PortName;
            Connect();
        }

        public void Disconnect()
        {
            _tmrRead.Stop();
            _port.Close();

            _port.DataReceived -= new SerialDataReceivedEventHandler(_port_DataReceived);
            _tmrRead.Elapsed -= new ElapsedEventHandler(_tmrRead_Elapsed);
            _tmrTimeout.Elapsed -= new ElapsedEventHandler(_tmrTimeout_Elapsed);
        }

        /// <summary>Sets the port</summary>
        /// <param name="PortName">Windows port name (ex: COM1)</param>
        protected void SetPort(string PortName)
        {
            if (IsOpen)
                throw new TraceException(_name, "Port must be closed to set port name");

            _port.PortName = PortName;
        }

        /// <summary>initializes device parameters</summary>
        /// <param name="ProcessIntervalMS">How fast the Serial device should check for new data</param>
        /// <param name="TimeoutMS">How long the port should wait for a response</param>
        protected virtual void Init(int ProcessIntervalMS, int TimeoutMS)
        {

            _commandQ = Queue.Synchronized(new Queue());
            _tmrRead = new System.Timers.Timer(ProcessIntervalMS);
            _tmrTimeout = new System.Timers.Timer(TimeoutMS);

            _initialized = true;
        }

        /// <summary>initializes device parameters</summary>
        /// <param name="ProcessIntervalMS">How fast the Serial device should check for new data</param>
        /// <param name="TimeoutMS">How long the port should wait for a response</param>
        /// <param name="PortEncoding">The encoding we should use for sending to and receiving data
        /// from the device.</param>
        protected virtual void Init(int ProcessIntervalMS, int TimeoutMS, Encoding PortEncoding)
        {
            _port.Encoding = PortEncoding;
            Init(ProcessIntervalMS, TimeoutMS);
        }

        /// <summary>sends data to the serial port</summary>
        /// <param name="data">Data to be Sent</param>
        protected void SendData(byte[] data)
        {
            SendData(_port.Encoding.GetString(data));
        }

        /// <summary>
        /// Replaces the receive EOT for this and all later reads.
        /// </summary>
        protected void SendData(string data, string ReceiveEOT)
        {
            _receiveEOT = ReceiveEOT;
            SendData(data);
        }

        /// <summary>low level data sender.  Adds SOT, EOT. Throws TraceException</summary>
        /// <param name="data">Data to be Sent</param>
        protected void SendData(string data)
        {
            try
            {

                // Waits up to 3 seconds for the previous send's reply handling to release the
                // port; the gate is reset below only after a non-empty send.
                if (!_mrePortAccess.WaitOne(3000, false))
                    throw new Exception("Serial Port has not been released");

                // Both timers start even for empty data, so an empty send still arms the timeout.
                _tmrTimeout.Start();
                _tmrRead.Start();
                if (data.Length > 0)
                {
                    if (_port.Encoding != System.Text.Encoding.ASCII)
                        new TraceEntry("Sending Binary Data: " + BitConverter.ToString(_port.Encoding.GetBytes(data)), System.Diagnostics.TraceLevel.Verbose, _name);
                    else
                        new TraceEntry("Sending ASCII Data: " + data, System.Diagnostics.TraceLevel.Verbose, _name);
                    _mrePortAccess.Reset();
                    _port.Write(_sendSOT + data + _sendEOT);

                    if (_useCommandQ)
                    {
                        _commandQ.Enqueue(data);
                    }
                }
            }
            catch (Exception ex)
            {
                // The gate is released on failure so later sends are not blocked by this one.
                _mrePortAccess.Set();
                throw new TraceException(_name, string.Format("Communication Failure sending data to {0} on Port {1}. Details: {2}", _name, _port.PortName, ex.Message));
            }
        }

        /// <summary>notify inheriting class that data has been received</summary>
        /// <param name="data">Incoming data</param>
        protected virtual void ProcessData(bool MessageIsComplete, string data, string Command)
        {
        }


        #region PrivateMethods

        /// <summary>raised by .NET SerialPort class when data is ready to read from the port</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _port_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            try
            {
                // Stops the read timer while data is arriving; the queued restart further down
                // begins the process delay again after the latest chunk.
                ReadTimerControl(false);

                string data = _port.ReadExisting();
                if (_port.Encoding != System.Text.Encoding.ASCII)
                    new TraceEntry("Reading Data: " + BitConverter.ToString(_port.Encoding.GetBytes(data)), System.Diagnostics.TraceLevel.Verbose, _name);
                else
                    new TraceEntry("Reading Data: " + data, System.Diagnostics.TraceLevel.Verbose, _name);

                // Any chunk containing "OK" is handled at once as an "OK" message and is not added
                // to the buffer, so other text in that chunk is lost.
                if (data.Contains("OK"))
                {
                    ThreadPool.QueueUserWorkItem(new WaitCallback(SendDataDirect), "OK");
                }
                else
                {
                    lock (_recievedB)
                        _recievedB.Append(data);
                    ThreadPool.QueueUserWorkItem(new WaitCallback(ReadTimerControl), true);
                }


            }
            catch (Exception ex)
            {
                new TraceEntry("Communication Failure reading data from " + _name + ". Details: " + ex.Message, System.Diagnostics.TraceLevel.Error, _name);
                if (SerialDeviceErrorEvent != null)
                    SerialDeviceErrorEvent(new ErrorEventArgs(_name, "Communication Failure reading data from " + _name + ". Details: " + ex.Message));
            }
        }

        private void SendDataDirect(object state)
        {
            new TraceEntry("Sending Data Direct: " + state.ToString(), System.Diagnostics.TraceLevel.Verbose, _name);
            // The port gate is released here because an OK reply completes the exchange without
            // going through the read timer.
            _mrePortAccess.Set();
            string command;
            lock (_commandQ.SyncRoot)
                command = _commandQ.Count > 0 ? _commandQ.Dequeue().ToString() : string.Empty;
            ProcessData(true, state.ToString(), command);
        }



        private void ReadTimerControl(object state)
        {
            if ((bool)state)
            {
                _tmrRead.Start();
            }
            else
            {
                _tmrRead.Stop();
            }
        }

        /// <summary>Raised by internal Read timmer every nn milliseconds</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _tmrRead_Elapsed(object sender, ElapsedEventArgs e)
        {
            // The read timer is single use per burst; it is restarted only when more data arrives
            // or a send starts.
            _tmrRead.Stop();
            _mrePortAccess.Set();
            ReadData();
        }

        /// <summary>indicates that a response has not been seen for x time quanitas</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _tmrTimeout_Elapsed(object sender, ElapsedEventArgs e)
        {
            _tmrTimeout.Stop();
            new TraceEntry(string.Format("Timeout Reading data from {0} on port {1}.  No response for {2} milliseconds", _name, _port.PortName, _tmrTimeout.Interval), System.Diagnostics.TraceLevel.Verbose, _name);
            if (SerialDeviceReadTimeoutEvent != null)
                SerialDeviceReadTimeoutEvent(new ErrorEventArgs(_name, string.Format("Timeout Reading data from {0} on port {1}.  No response for {2} milliseconds", _name, _port.PortName, _tmrTimeout.Interval)));
        }

        /// <summary>Sends the terminal command</summary>
        /// <param name="Command">Command to be sent to the device</param>
        public virtual void SendTerminalCommand(string Command)
        {
            SendData(Command);
        }
        #endregion
    }
}
