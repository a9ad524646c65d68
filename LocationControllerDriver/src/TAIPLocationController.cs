/*
 * Reads TAIP text messages from a serial port or socket connection and turns them into fixes for
 * the base controller. Each DataReceivedEvent payload is parsed with TAIPLocationMessage.Parse and
 * then raised through TAIPLocationMessageReceived. This class's own handler, subscribed first,
 * calls OnLocationAcquired or OnLocationLost according to the message's data age. The class also
 * exposes its name and its connection through IDeviceConnection.
 */
using System;
using System.Linq;

using ZalraRex;

using System.IO.Ports;
using System.Diagnostics;

namespace LocationControllerDriver
{
    public class TAIPLocationController : LocationController, IDeviceConnectionDebug, IDeviceConnection
    {
        public const int SERIAL_PORT_BAUD_RATE = 115200;
        public const Parity SERIAL_PORT_PARITY = Parity.None;
        public const int SERIAL_PORT_DATA_BITS = 8;
        public const StopBits SERIAL_PORT_STOP_BITS = StopBits.One;

        public const int LATITUDE_DECIMAL_PLACES = 7;
        public const int LONGITUDE_DECIMAL_PLACES = 7;

        public delegate void TAIPLocationMessageReceivedEventHandler(object sender, TAIPLocationMessageReceivedEventArgs args);
        public class TAIPLocationMessageReceivedEventArgs
        {
            public TAIPLocationMessage message;

            public TAIPLocationMessageReceivedEventArgs(TAIPLocationMessage inMessage)
            {
                message = inMessage;
            }
        }
        public event TAIPLocationMessageReceivedEventHandler TAIPLocationMessageReceived;

        private event EnhancedEventHandler ResponseEvent;

        ZalraRex.IByteStreamConnection _byteStream;
        object _messageLock;

        /// <summary>
        /// Both public constructors chain here first, so Name, _messageLock and the internal
        /// handler are in place before a connection is created.
        /// </summary>
        private TAIPLocationController(string name, int bufferSize = DEFAULT_LOCATION_BUFFER_SIZE) : base(bufferSize) {
            Name = name;

            _messageLock = new object();

            // Subscribed in the constructor, so it runs before any handler that callers add later.
            // Location reaches the base class only through this event.
            this.TAIPLocationMessageReceived += this.TAIPLocationController_TAIPLocationMessageReceived;
        }

        /// <summary>
        /// The serial defaults come from the SERIAL_PORT_* constants: 115200 baud, no parity, 8
        /// data bits and one stop bit.
        /// </summary>
        public TAIPLocationController(string name, int bufferSize, string portName, int baudRate = SERIAL_PORT_BAUD_RATE, Parity parity = SERIAL_PORT_PARITY, int dataBits = SERIAL_PORT_DATA_BITS, StopBits stopBits = SERIAL_PORT_STOP_BITS)
            : this(name, bufferSize)
        {
            _byteStream = new SerialPortConnection("TAIP Location Controller", TAIPLocationMessage.TAIP_MESSAGE_EOT);
            ((SerialPortConnection)_byteStream).Init(portName, baudRate, parity, dataBits, stopBits);
        }

        public TAIPLocationController(string name, int bufferSize, string ipAddress, int port)
            : this(name, bufferSize)
        {
            _byteStream = new SocketConnection("TAIP Location Controller", TAIPLocationMessage.TAIP_MESSAGE_EOT);
            ((SocketConnection)_byteStream).Init(ipAddress, port);
        }


        protected override void DoStart()
        {
            // The handler is attached before Connect, so it is already in place for data that
            // arrives right after the connection opens.
            _byteStream.DataReceivedEvent += _byteStream_DataReceivedEvent;
            _byteStream.Connect();
        }

        protected override void DoStop()
        {
            _byteStream.DataReceivedEvent -= _byteStream_DataReceivedEvent;
            _byteStream.Disconnect();
        }

        event EnhancedEventHandler IDeviceConnection.ResponseEvent
        {
            // The explicit interface event forwards add and remove to the private ResponseEvent.
            add { ResponseEvent += value; }
            remove { ResponseEvent -= value; }
        }

        //Handle data from byte stream
        private void _byteStream_DataReceivedEvent(IEventArgs e)
        {
            string message = e.Description;
            try
            {
                // _messageLock makes parsing and dispatch run one message at a time, so
                // overlapping callbacks cannot interleave their OnLocationAcquired and
                // OnLocationLost calls.
                lock (_messageLock)
                {
                    TAIPLocationMessage location = TAIPLocationMessage.Parse(message);
                    TAIPLocationMessageReceived?.Invoke(this, new TAIPLocationMessageReceivedEventArgs(location));
                }
            }
            catch (Exception ex)
            {
                // The catch also covers exceptions thrown by subscribers of
                // TAIPLocationMessageReceived, including LocationAcquired and LocationLost
                // handlers, because they run synchronously inside the try. The error becomes a
                // TraceEntry tagged with Name and is not rethrown to the connection.
                new TraceEntry("Invalid TAIP message received: " + ex.Message + " (Tried to parse \"" + message + "\")", TraceLevel.Error, Name);
            }
        }

        //Handle actual TAIP message parsed from data
        private void TAIPLocationController_TAIPLocationMessageReceived(object sender, TAIPLocationMessageReceivedEventArgs args)
        {
            TAIPLocationMessage message = args.message;
            // Only Fresh data sets a fix. Old data is neither an acquisition nor a loss, so the
            // current fix and the loss counter stay as they were.
            if (message.DataAge == TAIPLocationMessage.GPSDataAge.Fresh)
            {
                DateStampedLocation currentLocation = DateStampedLocation.FromTAIPMessage(message);

                OnLocationAcquired(currentLocation);
            }
            else if (message.DataAge == TAIPLocationMessage.GPSDataAge.NotAvailable)
            {
                OnLocationLost();
            }
        }

        public string Name { get; set; }

        /// <summary>
        /// XORs every byte into one: {0x41, 0x42} gives 0x03, and an empty array gives 0.
        /// </summary>
        public static byte XORChecksum(byte[] data)
        {
            byte checksum = 0;
            foreach (byte b in data)
            {
                checksum = (byte)(checksum ^ b);
            }

            return checksum;
        }

        void IDeviceConnectionDebug.RunCommand(Enum Command, string Params)
        {
        }

        string IDeviceConnection.Name
        {
            get { return Name; }
        }

        /// <summary>
        /// Returns the serial or socket connection built by whichever public constructor was used.
        /// </summary>
        IByteStreamConnection IDeviceConnection.Connection
        {
            get { return _byteStream; }
        }
    }
}
