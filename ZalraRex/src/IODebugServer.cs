/*
 * Serves a line-based text protocol over a serial port or TCP socket that lets a client list,
 * read, set and force the digital input and output points this server holds. A constructor or
 * SetByteStreamConnection stores an IByteStreamConnection and subscribes to its DataReceivedEvent,
 * and Begin connects it. Each received text is split on Delimiter and dispatched by its first
 * field to a handler, which finds the point by address and type, acts on it and answers with the
 * point in a brace-delimited key=value form. Every reply and error gets LineEnding appended and is
 * sent from a thread-pool work item, which reads the current connection only when it runs. The
 * point lists are this server's own copies, changed afterwards only through the Add and Remove
 * methods.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace ZalraRex
{
    /// <summary>
    /// Class handles IOPoint debuging commands for RS232 and Tcp connections.
    /// </summary>
    public class IODebugServer
    {
		#region Enum:  ConstructorFlag = 0: RS232; = 1: Tcp;
		private enum ConstructorFlag
		{
			RS232 = 0,
			Tcp = 1,
		}
		#endregion
		#region Enum:  ErrorResponse
		private enum ErrorResponse
		{
			Success = 0,
			EmptyCommand = 1,
			InputNotFound = 2,
			OutputNotFound = 3,
			CommandsBlocked = 4,
			InputForced = 5,
			OutputForce = 6,
			WrongNumberOfArguments = 7,
			UnknownError = 255,
		};
		#endregion
		#region fields
		
		/// <summary>
		/// Besides ending every reply, LineEnding is handed as a string to the serial and socket
		/// connections when they are built, so it must be set before a connection is created to
		/// reach it.
		/// </summary>
		private const char DEFAULT_LINE_ENDING = '\r';
		/// <summary>
		/// One separator serves both for splitting requests and for building replies; setting
		/// Delimiter to ';' makes "GET_IO;3;Input" the request form and separates reply fields with
		/// ';' as well.
		/// </summary>
		private const char DEFAULT_DELIMITER = ',';
		private const char IO_POINT_OPENING_DELIMITER = '{';
		private const char IO_POINT_CLOSING_DELIMITER = '}';
		private const char IO_POINT_LIST_OPENING_DELIMITER = '[';
		private const char IO_POINT_LIST_CLOSING_DELIMITER = ']';
		/// <summary>
		/// Keys of each point's reply, which GetIOPointTransmissionString writes in the order Type,
		/// Address, Label, State, IsForced.
		/// </summary>
		private const string LABEL_IDENTIFIER = "Label";
		private const string ADDRESS_IDENTIFIER = "Address";
		private const string STATE_IDENTIFIER = "State";
		private const string FORCE_IDENTIFIER = "IsForced";
		private const string TYPE_IDENTIFIER = "Type";
		private const string ERROR_RESPONSE = "Error";
		/// <summary>
		/// Compared with the upper-cased first field, so "get_io" also selects GET_IO; the first
		/// field is not trimmed, so it must carry no surrounding spaces.
		/// </summary>
		private const string IO_LIST_COMMAND = "IO_LIST";
		private const string GET_IO_COMMAND = "GET_IO";
		private const string SET_IO_COMMAND = "SET_IO";
		private const string FORCE_IO_COMMAND = "FORCE_IO";
		/// <summary>
		/// The number of arguments in a get request ("GET_IO, [ADDRESS], [TYPE(Input|Output)]")
		/// </summary>
		private const int GET_REQUEST_ARGUMENT_COUNT = 3;
		/// <summary>
		/// The number of arguments in a set request ("SET_IO, [ADDRESS], [TYPE(Input|Output)], [STATE(On|Off)]")
		/// </summary>
		private const int SET_REQUEST_ARGUMENT_COUNT = 4;
		/// <summary>
		/// The number of arguments in a force request ("FORCE_IO, [ADDRESS], [TYPE(Input|Output)], [STATE(On|Off)]")
		/// </summary>
		private const int FORCE_REQUEST_ARGUMENT_COUNT = 4;

		#region Default SerialConnection Init
		public const Handshake DEFAULT_RS232_HANDSHAKE = Handshake.None;
		public const Parity DEFAULT_RS232_PARITY = Parity.None;
		public const StopBits DEFAULT_RS232_STOP_BITS = StopBits.One;
		public const int DEFAULT_RS232_DATA_BITS = 8;
		public const int DEFAULT_RS232_BAUD_RATE = 115200;
		#endregion
		public const int DEFAULT_TCP_PORT = 1989;
		public const string DEFAULT_TCP_IP_ADDRESS = "192.168.1.205";
		#endregion
		#region Fields

		#region  private readonly
		private IByteStreamConnection _byteStreamConnection;
		#endregion
		#region  private
		/// <summary>
		/// Start as empty lists so that a null argument in a constructor still leaves both lists
		/// usable by SendIOList and FindIOPoint.
		/// </summary>
		private List<OutputPoint> _outputPoints = new List<OutputPoint>();
		private List<InputPoint> _inputPoints = new List<InputPoint>(); 
		#endregion
		#endregion
		#region Constructors
		public IODebugServer(IByteStreamConnection byteStreamConnection, IEnumerable<InputPoint> inputPoints, IEnumerable<OutputPoint> outputPoints)
		{
			LineEnding = DEFAULT_LINE_ENDING;

			// The given connection is stored and subscribed but not connected; Begin does that.
			SetByteStreamConnection(byteStreamConnection);

			// The List constructor copies the sequence, so later changes to the caller's
			// collection are not seen here.
			if (inputPoints != null)
			{
				_inputPoints = new List<InputPoint>(inputPoints);
			}

			if (outputPoints != null)
			{
				_outputPoints = new List<OutputPoint>(outputPoints);
			}

			Delimiter = DEFAULT_DELIMITER;
			LineEnding = DEFAULT_LINE_ENDING;
		}

		public IODebugServer(IByteStreamConnection byteStreamConnection, IEnumerable<InputPoint> inputPoints)
            : this (byteStreamConnection, inputPoints, null)
        {
            
        }

		public IODebugServer(IByteStreamConnection byteStreamConnection, IEnumerable<OutputPoint> outputPoints)
            : this (byteStreamConnection, null, outputPoints)
        {
            
        }

		public IODebugServer(IByteStreamConnection byteStreamConnection)
            : this (byteStreamConnection, null, null)
        {
            
        }

		public IODebugServer(String serialPort, IEnumerable<InputPoint> inputPoints, IEnumerable<OutputPoint> outputPoints)
		{
			// LineEnding is set before the connection is built because SerialPortConnection
			// receives LineEnding.ToString() at construction.
			LineEnding = DEFAULT_LINE_ENDING;

			SetByteStreamConnection(serialPort);

			if (inputPoints != null)
			{
				_inputPoints = new List<InputPoint>(inputPoints);
			}

			if (outputPoints != null)
			{
				_outputPoints = new List<OutputPoint>(outputPoints);
			}

			Delimiter = DEFAULT_DELIMITER;
			LineEnding = DEFAULT_LINE_ENDING;
		}

		public IODebugServer(String serialPort, IEnumerable<InputPoint> inputPoints)
            : this (serialPort, inputPoints, null)
        {
            
        }

		public IODebugServer(String serialPort, IEnumerable<OutputPoint> outputPoints)
            : this (serialPort, null, outputPoints)
        {
            
        }

		public IODebugServer(String serialPort)
            : this (serialPort, null, null)
        {
            
        }

		public IODebugServer(IPEndPoint ipEndPoint, IEnumerable<InputPoint> inputPoints, IEnumerable<OutputPoint> outputPoints)
		{
			// Set first for the same reason: SocketServerConnection is built with
			// LineEnding.ToString().
			LineEnding = DEFAULT_LINE_ENDING;

			SetByteStreamConnection(ipEndPoint);

			if (inputPoints != null)
			{
				_inputPoints = new List<InputPoint>(inputPoints);
			}

			if (outputPoints != null)
			{
				_outputPoints = new List<OutputPoint>(outputPoints);
			}

			Delimiter = DEFAULT_DELIMITER;
			LineEnding = DEFAULT_LINE_ENDING;
		}

		public IODebugServer(IPEndPoint ipEndPoint, IEnumerable<InputPoint> inputPoints)
            : this (ipEndPoint, inputPoints, null)
        {
            
        }

		public IODebugServer(IPEndPoint ipEndPoint, IEnumerable<OutputPoint> outputPoints)
            : this (ipEndPoint, null, outputPoints)
        {
            
        }

		/// <summary>
		/// The IPEndPoint constructor throws for a port outside 0 to 65535 before any other setup
		/// runs.
		/// </summary>
		public IODebugServer(IPAddress ipAddress, int port, IEnumerable<InputPoint> inputPoints, IEnumerable<OutputPoint> outputPoints)
            : this (new IPEndPoint(ipAddress, port), inputPoints, outputPoints)
        {
            
        }

		public IODebugServer(IPAddress ipAddress, int port, IEnumerable<InputPoint> inputPoints)
            : this (new IPEndPoint(ipAddress, port), inputPoints, null)
        {
            
        }

		public IODebugServer(IPAddress ipAddress, int port)
            : this (new IPEndPoint(ipAddress, port), null, null)
        {
            
        } 

		/// <summary>
		/// IPAddress.Parse throws on a malformed address string, so none of the chained
		/// constructor's setup happens in that case.
		/// </summary>
		public IODebugServer(String ipAddress, int port, IEnumerable<InputPoint> inputPoints, IEnumerable<OutputPoint> outputPoints)
            : this (IPAddress.Parse(ipAddress), port, inputPoints, outputPoints)
        {
            
        }

		public IODebugServer(String ipAddress, int port, IEnumerable<InputPoint> inputPoints)
            : this (IPAddress.Parse(ipAddress), port, inputPoints, null)
        {
            
        }

		public IODebugServer(String ipAddress, int port, IEnumerable<OutputPoint> outputPoints)
            : this (IPAddress.Parse(ipAddress), port, null, outputPoints)
        {
            
        }

		public IODebugServer(String ipAddress, int port)
            : this (IPAddress.Parse(ipAddress), port, null, null)
        {
            
        } 
		#endregion
		#region public
        /// <summary>
        /// Returns the live list behind an IEnumerable, so an enumeration reflects later AddOutput
        /// and RemoveOutput calls.
        /// </summary>
        public IEnumerable<OutputPoint> OutputPoints
        {
            get
            {
                return _outputPoints;
            }
        }

        public IEnumerable<InputPoint> InputPoints
        {
            get
            {
                return _inputPoints;
            }
        }

        public char Delimiter { get; set;}

		/// <summary>
		/// At construction, this is set to '\r', the default line ending of other functionally similar protocols.
		/// Make sure to set it to an appropriate value for your solution if your application requires a different one.
		/// </summary>
        public char LineEnding { get; set;}

		/// <summary>
		/// Contains uses IOPoint's Equals, which is not overridden, so only the same instance
		/// counts as a duplicate; a second point with the same address is accepted, and FindIOPoint
		/// then returns the first one added.
		/// </summary>
		public IODebugServer AddInput(InputPoint inputPoint)
        {
            if (_inputPoints.Contains(inputPoint))
            {
                throw new Exception("InputPoint " + inputPoint.Label + " already exists in InputPoints list");
            }

            _inputPoints.Add(inputPoint);
            return this;
        }

        /// <summary>
        /// Removing a point that is not in the list is a no-op; like the Add methods it returns
        /// this, so calls can be chained.
        /// </summary>
        public IODebugServer RemoveInput(InputPoint inputPoint)
        {
            if (! _inputPoints.Contains(inputPoint))
            {
                return this;
            }

            _inputPoints.Remove(inputPoint);
            return this;
        }

		public IODebugServer AddOutput(OutputPoint outputPoint)
        {
            if (_outputPoints.Contains(outputPoint))
            {
                throw new Exception("OutputPoint " + outputPoint.Label + " already exists in OutputPoints list");
            }

            _outputPoints.Add(outputPoint);
            return this;
        }

        public IODebugServer RemoveOutput(OutputPoint outputPoint)
        {
            if (! _outputPoints.Contains(outputPoint))
            {
                return this;
            }

            _outputPoints.Remove(outputPoint);
            return this;
        }
		#endregion
		#region Settings
		#region Serial Connection
		/// <summary>
		/// Sets up the serial port at 115200 baud, 8 data bits, no parity, one stop bit and ASCII
		/// encoding; Begin opens it. Failures are only traced, which leaves any earlier connection in place.
		/// </summary>
		public void SetByteStreamConnection(String serialPort)
		{
			try
			{
				var connection = new SerialPortConnection(serialPort, LineEnding.ToString());
				connection.Init(serialPort, DEFAULT_RS232_BAUD_RATE, DEFAULT_RS232_PARITY, DEFAULT_RS232_DATA_BITS, DEFAULT_RS232_STOP_BITS, false, Encoding.ASCII);

				SetByteStreamConnection(connection);
			}
			catch (Exception ex)
			{
				new TraceEntry("Exception caught while initializing IODebugServer with SerialPortConnection: " + ex.Message, TraceLevel.Warning, GetType().Name);
			}
		}

		/// <summary>
		/// Unlike a failure inside the IPEndPoint overload, a malformed address string throws from
		/// IPAddress.Parse here, outside any try, and reaches the caller.
		/// </summary>
		public void SetByteStreamConnection(String ipAddress, int port)
		{
			SetByteStreamConnection(IPAddress.Parse(ipAddress), port);
		}

		public void SetByteStreamConnection(IPAddress ipAddress, int port)
		{
			SetByteStreamConnection(new IPEndPoint(ipAddress, port));
		}

		public void SetByteStreamConnection(IPEndPoint ipEndPoint)
		{
			try
			{
				var address = ipEndPoint.Address;
				var port = ipEndPoint.Port;

				var connection = new SocketServerConnection(address.ToString(), LineEnding.ToString());
				connection.Init(address.ToString(), port);
				// Replies already end with LineEnding, as on the serial link.
				connection.DoAppendEOT = false;
				SetByteStreamConnection(connection);
			}
			catch (Exception ex)
			{
				// A failure here is only traced, leaving any earlier connection in place, as in
				// the serial overload.
				new TraceEntry("Exception caught while initializing IODebugServer with SocketConnection: " + ex.Message, TraceLevel.Warning, GetType().Name);
			}
		}

		public void SetByteStreamConnection(IByteStreamConnection byteStreamConnection)
		{
			try
			{
				// The old connection is unhooked and disconnected only when it reports
				// IsConnected.
				if (_byteStreamConnection != null && _byteStreamConnection.IsConnected)
				{
					_byteStreamConnection.DataReceivedEvent -= _byteStreamConnection_DataReceivedEvent;
					_byteStreamConnection.Disconnect();
					_byteStreamConnection = null;
				}
			}
			catch (Exception ex)
			{
				new TraceEntry("Exception caught while disconnecting IODebugServer IByteStreamConnection: " + ex.Message, TraceLevel.Warning, GetType().Name);
			}
            try
            {
				// Assigned before subscribing, so if subscribing throws the new connection is
				// still stored and the exception is only traced.
				_byteStreamConnection = byteStreamConnection;
                _byteStreamConnection.DataReceivedEvent += _byteStreamConnection_DataReceivedEvent;
            }
            catch (Exception ex)
            {
                new TraceEntry("Exception caught while connecting IODebugServer IByteStreamConnection: " + ex.Message, TraceLevel.Warning, GetType().Name);
            }
		}
		#endregion

		#region Processing Received Data 
		/// <summary>
		/// Begins IODebugging by connecting the ByteStream connection if it is not already connected.
		/// Received commands are handled as they arrive through the connection's data received event.
		/// </summary>
		public void Begin()
		{
			// Connect runs only when IsConnected is false, so calling Begin again on a live
			// connection does nothing.
			if (! _byteStreamConnection.IsConnected)
			{
				_byteStreamConnection.Connect();
			}
		}
        
        private void _byteStreamConnection_DataReceivedEvent(IEventArgs e)
        {
            // For "SET_IO,5,Output,On" this yields ["SET_IO","5","Output","On"]; each handler
            // receives the array without its first element.
            var arguments = e.Description.Split(Delimiter);
            if (arguments.Length == 0)
            {
                SendErrorResponse("", ErrorResponse.EmptyCommand);
            }

            // A first field that matches none of the four commands falls through the switch and
            // gets no reply at all.
            switch (arguments[0].ToUpper())
            {
                case IO_LIST_COMMAND:
                    SendIOList();
                    break;
                case GET_IO_COMMAND:
                    HandleGetRequest(arguments.SubArray(1));
                    break;
                case SET_IO_COMMAND:
                    HandleSetRequest(arguments.SubArray(1));
                    break;
                case FORCE_IO_COMMAND:
                    HandleForceRequest(arguments.SubArray(1));
                    break;
            }
        }

        /// <summary>
        /// The request counts include the command, which the handlers no longer receive. Answers
        /// the point in the IO_LIST form, e.g. "{Type=Input,Address=3,Label=X,State=On,IsForced=False}".
        /// </summary>
        private void HandleGetRequest(String[] arguments)
        {
            // "GET_IO,3,Input" leaves ["3","Input"], two elements, which equals
            // GET_REQUEST_ARGUMENT_COUNT minus one.
            if (arguments.Length != GET_REQUEST_ARGUMENT_COUNT - 1)
            {
                SendErrorResponse(GET_IO_COMMAND, ErrorResponse.WrongNumberOfArguments);
                return;
            }

            var ioPoint = FindIOPoint(GET_IO_COMMAND, arguments);
            if (ioPoint != null)
            {
                SendBackgroundData(GetIOPointTransmissionString(ioPoint));
            }
        }

        /// <summary>
        /// Sets an output and answers it as GET_IO does; its State follows once the controller
        /// reports the write back. An input answers an error.
        /// </summary>
        private void HandleSetRequest(String[] arguments)
        {
            if (arguments.Length != SET_REQUEST_ARGUMENT_COUNT - 1)
            {
                SendErrorResponse(SET_IO_COMMAND, ErrorResponse.WrongNumberOfArguments);
                return;
            }

            var ioPoint = FindIOPoint(SET_IO_COMMAND, arguments);
            // A null point needs no reply here because FindIOPoint has already sent the not-found
            // error; an input is refused with OutputNotFound because only outputs can be set.
            if (ioPoint is InputPoint)
            {
                SendErrorResponse(SET_IO_COMMAND, ErrorResponse.OutputNotFound, arguments);
            }
            else if (ioPoint != null)
            {
                ((OutputPoint)ioPoint).State = IsOn(arguments[2]);
                SendBackgroundData(GetIOPointTransmissionString(ioPoint));
            }
        }

        /// <summary>
        /// Forces an input or output to the state and answers it as GET_IO does.
        /// </summary>
        private void HandleForceRequest(String[] arguments)
        {
            if (arguments.Length != FORCE_REQUEST_ARGUMENT_COUNT - 1)
            {
                SendErrorResponse(FORCE_IO_COMMAND, ErrorResponse.WrongNumberOfArguments);
                return;
            }

            var ioPoint = FindIOPoint(FORCE_IO_COMMAND, arguments);
            if (ioPoint != null)
            {
                // IsOn treats anything but "On", ignoring case and surrounding spaces, as off, so
                // "FORCE_IO,3,Input,1" forces input 3 off.
                ioPoint.ForceState(IsOn(arguments[2]));
                SendBackgroundData(GetIOPointTransmissionString(ioPoint));
            }
        }

        /// <summary>
        /// Finds the point by "[ADDRESS], [TYPE(Input|Output)]" in this server's lists, or answers
        /// an error and returns null.
        /// </summary>
        private IOPoint FindIOPoint(String originalRequest, String[] arguments)
        {
            int address;
            // Type matching ignores case and surrounding spaces, so " output" selects the output
            // list.
            bool isOutput = arguments[1].Trim().Equals("Output", StringComparison.OrdinalIgnoreCase);
            bool isInput = arguments[1].Trim().Equals("Input", StringComparison.OrdinalIgnoreCase);
            IOPoint ioPoint = null;
            // A non-numeric address leaves ioPoint null and so produces a not-found error.
            if (int.TryParse(arguments[0].Trim(), out address))
            {
                // Find returns the first point with that address in list order; a type other than
                // Input or Output searches no list.
                ioPoint = isOutput ? (IOPoint)_outputPoints.Find(p => p.Address == address) : isInput ? _inputPoints.Find(p => p.Address == address) : null;
            }
            if (ioPoint == null)
            {
                // Any type other than Output, including an unrecognized one, is reported as
                // InputNotFound; the reply echoes the remaining arguments.
                SendErrorResponse(originalRequest, isOutput ? ErrorResponse.OutputNotFound : ErrorResponse.InputNotFound, arguments);
            }
            return ioPoint;
        }

        private static bool IsOn(String state)
        {
            return state.Trim().Equals("On", StringComparison.OrdinalIgnoreCase);
        }
		#endregion
		#region Sending Data

        /// <summary>
        /// A string[] passed as the params argument is used as the Object[] itself through array
        /// covariance, so each request argument becomes its own field: FindIOPoint failing on
        /// ["9","Input"] for GET_IO sends "Error,GET_IO,9,Input," followed by LineEnding.
        /// </summary>
        private void SendErrorResponse(String originalRequest, ErrorResponse errorResponse, params Object[] arguments)
        {
            var stringBuilder = new StringBuilder(); 
            
            stringBuilder.Append(ERROR_RESPONSE);
            stringBuilder.Append(Delimiter);
            
            stringBuilder.Append(originalRequest);
            stringBuilder.Append(Delimiter);
            
            if (arguments != null)
            {
                foreach (var argument in arguments)
                {
                    stringBuilder.Append(argument.ToString());
                    stringBuilder.Append(Delimiter.ToString());
                }
            }

            SendBackgroundData(stringBuilder.ToString());
        }

        private void SendBackgroundData(StringBuilder data, bool appendLineEnding = true)
        {
            SendBackgroundData(data.ToString(), appendLineEnding);
        }

		private void SendBackgroundData(string data, bool appendLineEnding = true)
		{
			if (appendLineEnding)
			{
				data += LineEnding.ToString();
			}

			// Every caller in this class uses the default and gets LineEnding appended. Sending
			// runs on a thread-pool thread, so the receive handler returns at once; the pool gives
			// no ordering guarantee between two queued replies.
			ThreadPool.QueueUserWorkItem(new WaitCallback(SendData), data);
		}

		private void SendIOList()
		{
            var stringBuilder = new StringBuilder();
            // With input 3 and output 7 the list reads
            // "[{Type=Input,Address=3,...},{Type=Output,Address=7,...}]", inputs always before
            // outputs.
            stringBuilder.Append(IO_POINT_LIST_OPENING_DELIMITER);

            foreach (var inputPoint in _inputPoints)
            {
                stringBuilder.Append(GetIOPointTransmissionString(inputPoint));
                stringBuilder.Append(Delimiter);
            }

            foreach (var outputPoint in _outputPoints)
            {
                stringBuilder.Append(GetIOPointTransmissionString(outputPoint));
                stringBuilder.Append(Delimiter);
            }
            // With no points at all the builder ends in '[' rather than a delimiter, so nothing is
            // removed and "[]" is sent.
            RemoveTrailingDelimiter(stringBuilder);

            stringBuilder.Append(IO_POINT_LIST_CLOSING_DELIMITER);
            SendBackgroundData(stringBuilder);
		}

        private void SendData(Object data)
        {
            // The connection is read when the work item runs, not when it was queued, so a reply
            // queued before SetByteStreamConnection swaps connections may go out on the new one.
            _byteStreamConnection.Send(data.ToString());
        }
		#endregion

		#endregion

		#region Automatic Data Formatting/Sending
		private String GetIOPointTransmissionString(IOPoint ioPoint)
		{
			// State is read once here; for a set output it still shows the value before the
			// controller's write-back arrives.
			var state = GetIOPointState(ioPoint);
			var type = GetTypeString(ioPoint);

			var stringBuilder = new StringBuilder();
			
			stringBuilder.Append(IO_POINT_OPENING_DELIMITER);
			
			stringBuilder.Append(TYPE_IDENTIFIER + "=" + type );
			stringBuilder.Append(Delimiter);
			
			stringBuilder.Append(string.Format("{0}={1}", ADDRESS_IDENTIFIER, ioPoint.Address));
			stringBuilder.Append(Delimiter);
			
			stringBuilder.Append(string.Format("{0}={1}", LABEL_IDENTIFIER, ioPoint.Label));
			stringBuilder.Append(Delimiter);
			
			stringBuilder.Append(string.Format("{0}={1}", STATE_IDENTIFIER, state));
			stringBuilder.Append(Delimiter);
			
			// bool.ToString writes "True" or "False", unlike State, which is written as "On" or
			// "Off".
			stringBuilder.Append(string.Format("{0}={1}", FORCE_IDENTIFIER, ioPoint.IsForced));

			stringBuilder.Append(IO_POINT_CLOSING_DELIMITER);

			return stringBuilder.ToString();
		}

		private void RemoveTrailingDelimiter(StringBuilder stringBuilder)
		{
			// Delimiter is a single char, so removing exactly one character drops the whole
			// trailing separator; only one is removed even if several trail.
			if (stringBuilder.ToString().EndsWith(Delimiter.ToString()))
			{
				stringBuilder.Remove(stringBuilder.Length - 1  , 1);
			}
		}


		/// <summary>
		/// Both point types expose State as a bool; for an inverted input it is the inverted value
		/// stored in _state, and any other IOPoint subtype yields an empty string.
		/// </summary>
		private static String GetIOPointState(IOPoint ioPoint)
		{
			if (ioPoint is OutputPoint)
			{
				var outputPoint = ioPoint as OutputPoint;
				return outputPoint.State ? "On" : "Off";
			}

			if (ioPoint is InputPoint)
			{
				var inputPoint = ioPoint as InputPoint;
				return inputPoint.State ? "On" : "Off";
			}
			return "";
		}

		/// <summary>
		/// Checked in the same order as GetIOPointState; the returned words are the same ones
		/// FindIOPoint accepts as request types, so a reply's Type value can be sent straight back
		/// in GET_IO.
		/// </summary>
		private static String GetTypeString(IOPoint ioPoint)
		{
			if (ioPoint is OutputPoint)
			{
				return "Output";
			}

			if (ioPoint is InputPoint)
			{
				return "Input";
			}

			return "Unknown";
		}
		#endregion
	}
}
