/*
 * Reads TAIP location text from a serial port or socket byte stream and tracks whether a usable
 * position fix is held. Start subscribes to the stream's data event and connects, and Stop undoes
 * both. Each received text is parsed under a lock and raised as TAIPLocationMessageReceived, whose
 * first subscriber is this class's own state handler. A Fresh message becomes the current
 * location, goes into the circular buffer and raises LocationAcquired. A run of NotAvailable
 * messages eventually clears the current location and raises LocationLost. Old messages change
 * nothing, and texts that fail to parse are traced and dropped.
 */
using System;

using System.Diagnostics;
using System.IO.Ports;

using ZalraRex;

namespace DalveZa {
    public class TAIPLocationController : IDeviceConnectionDebug, IDeviceConnection {
        public const int SERIAL_PORT_BAUD_RATE = 115200;
        public const Parity SERIAL_PORT_PARITY = Parity.None;
        public const int SERIAL_PORT_DATA_BITS = 8;
        public const StopBits SERIAL_PORT_STOP_BITS = StopBits.One;
        /// <summary>
        /// Default for LocationLostCount; with 5, the sixth NotAvailable message in a row after a
        /// fix is the one that raises LocationLost.
        /// </summary>
        public const int DEFAULT_LOCATION_LOST_COUNT = 5;
        public const int LATITUDE_DECIMAL_PLACES = 7;
        public const int LONGITUDE_DECIMAL_PLACES = 7;

        /// <summary>
        /// Raised once for every text that parses; the private constructor subscribes the internal
        /// handler, so it runs before any handler added from outside.
        /// </summary>
        public delegate void TAIPLocationMessageReceivedEventHandler(object sender, TAIPLocationMessageReceivedEventArgs args);
        public event TAIPLocationMessageReceivedEventHandler TAIPLocationMessageReceived;
        public class TAIPLocationMessageReceivedEventArgs {
            public TAIPLocationMessage message;
            public TAIPLocationMessageReceivedEventArgs(TAIPLocationMessage inMessage) {
                message = inMessage;
            }
        }

        /// <summary>
        /// Raised on every Fresh message, not only on the first one after a loss.
        /// </summary>
        public delegate void LocationAcquiredEventHandler(object sender, LocationAcquiredEventArgs args);
        public event LocationAcquiredEventHandler LocationAcquired;
        public class LocationAcquiredEventArgs {
            public DateStampedLocation location;
            /// <summary>
            /// True when no valid location was held just before this message, either because none
            /// has been seen yet or because it was lost.
            /// </summary>
            public Boolean firstAcquisition;
            public LocationAcquiredEventArgs(DateStampedLocation inLocation, Boolean inFirstAcquisition) {
                location = inLocation;
                firstAcquisition = inFirstAcquisition;
            }
        }

        public delegate void LocationLostEventHandler(object sender, LocationLostEventArgs args);
        public event LocationLostEventHandler LocationLost;
        public class LocationLostEventArgs {
            /// <summary>
            /// The location that was current just before it was cleared.
            /// </summary>
            public DateStampedLocation lastKnownLocation;
            public LocationLostEventArgs(DateStampedLocation inLastKnownLocation) {
                lastKnownLocation = inLastKnownLocation;
            }
        }

        /// <summary>
        /// Assigned by whichever public constructor ran; the private constructor leaves it unset.
        /// </summary>
        private IByteStreamConnection _byteStream;

        private Boolean _started;

        /// <summary>
        /// History of Fresh locations, each added with PushFront; its capacity comes from the
        /// bufferSize constructor argument.
        /// </summary>
        private CircularBuffer<DateStampedLocation> _locations;

        // this location is set to null initially
        // this tells us whether the location has been set
        // so if the location is lost and re-established,
        // we know to set off another first acquisition event
        private DateStampedLocation _currentLocation;

        // number of lost locations before we consider the location invalid
        private int _locationLostCount, _locationLostCounter;

        /// <summary>
        /// _startStopLock guards _started and the data-event subscription, and _messageLock
        /// serializes parsing and dispatch. _locationLock is taken only by the LocationValid
        /// getter, and _getLocationLock only by LastKnownLocation.
        /// </summary>
        private object _startStopLock, _locationLock, _getLocationLock, _messageLock;

        /// <summary>
        /// Shared setup run by both public constructors: default loss limit, zero counter, empty
        /// buffer, the locks, and the subscription of the internal handler.
        /// </summary>
        private TAIPLocationController(String name, int bufferSize) {
            this.Name = name;
            this._locationLostCount = TAIPLocationController.DEFAULT_LOCATION_LOST_COUNT;
            this._locationLostCounter = 0;

            this._locations = new CircularBuffer<DateStampedLocation>(bufferSize);

            this._startStopLock = new object();
            this._started = false;
            this._locationLock = new object();
            this._messageLock = new object();
            this._getLocationLock = new object(); 

            this.TAIPLocationMessageReceived += TAIPLocationController_TAIPLocationMessageReceived;
        }

        /// <summary>
        /// Serial variant; the defaults give 115200 baud, 8 data bits, no parity and one stop bit.
        /// Init only configures the port, because Connect waits for Start.
        /// </summary>
        public TAIPLocationController(String name, int bufferSize, String portName, int baudRate = TAIPLocationController.SERIAL_PORT_BAUD_RATE, Parity parity = TAIPLocationController.SERIAL_PORT_PARITY,
           int dataBits = TAIPLocationController.SERIAL_PORT_DATA_BITS, StopBits stopBits = TAIPLocationController.SERIAL_PORT_STOP_BITS) : this(name, bufferSize) {
            this._byteStream = new SerialPortConnection("TAIP Location Controller", TAIPLocationMessage.TAIP_MESSAGE_EOT);
            ((SerialPortConnection)this._byteStream).Init(portName, baudRate, parity, dataBits, stopBits);
        }

        /// <summary>
        /// Socket variant; as with the serial one, the connection is configured here and opened
        /// only by Start.
        /// </summary>
        public TAIPLocationController(String name, int bufferSize, String ipAddress, int port) : this(name, bufferSize) {
            this._byteStream = new SocketConnection("TAIP Location Controller", TAIPLocationMessage.TAIP_MESSAGE_EOT);
            ((SocketConnection)this._byteStream).Init(ipAddress, port);
        }

        // IDevice members

        event EnhancedEventHandler IDeviceConnection.ResponseEvent {
            // Adding or removing handlers through the interface has no effect, because the
            // accessors store nothing.
            add {
            }

            remove {
            }
        }

        String IDeviceConnection.Name { get { return this.Name; } }

        IByteStreamConnection IDeviceConnection.Connection { get { return this._byteStream; } }

        /// <summary>
        /// Calling Start again while started does nothing. The handler is attached before Connect,
        /// so text that arrives as soon as the link opens is still handled.
        /// </summary>
        public void Start() {
            lock(this._startStopLock) {
                if (this._started)
                    return;
                this._started = true;
                this._byteStream.DataReceivedEvent += _byteStream_DataReceivedEvent;
                this._byteStream.Connect();
            }
        }

        /// <summary>
        /// Calling Stop again while stopped does nothing; detaching first means no text is
        /// processed once disconnect begins.
        /// </summary>
        public void Stop() {
            lock(this._startStopLock) {
                if (!this._started)
                    return;
                this._started = false;
                this._byteStream.DataReceivedEvent -= _byteStream_DataReceivedEvent;
                this._byteStream.Disconnect();
            }

        }

        private event EnhancedEventHandler ResponseEvent;

        /// <summary>
        /// Ignores the command and its parameters.
        /// </summary>
        void IDeviceConnectionDebug.RunCommand(Enum Command, String Params) {
            return;
        }

        // entry point for processing of TAIP messages
        private void _byteStream_DataReceivedEvent(IEventArgs e) {
            // The event's Description carries the received text.
            String message = e.Description;

            try {
                // Only one text is parsed and dispatched at a time, so the counter and
                // current-location updates in the handler never run concurrently with each other.
                lock(this._messageLock) {
                    TAIPLocationMessage parsed = TAIPLocationMessage.Parse(message);

                    if (TAIPLocationMessageReceived != null)
                        TAIPLocationMessageReceived(this, new TAIPLocationMessageReceivedEventArgs(parsed));
                }
            }
            catch (Exception x) {
                // This also catches exceptions thrown by any subscriber during dispatch, including
                // LocationAcquired and LocationLost handlers; they are all traced as invalid
                // messages and the text is dropped.
                new TraceEntry("Invalid TAIP message received: " + x.Message + " (Tried to parse \"" + message + "\")", TraceLevel.Error, this.Name);
                return;
            }
        }

        // event handler for when a TAIP message is received
        private void TAIPLocationController_TAIPLocationMessageReceived(object sender, TAIPLocationMessageReceivedEventArgs args) {
            // if we didn't have a valid location, we will set off a location acquisition event later
            Boolean locationWasLost = !this.LocationValid;

            TAIPLocationMessage message = args.message;
            // locationWasLost was read before this assignment, so it reflects the state before
            // this message arrived.
            if(message.DataAge == TAIPLocationMessage.GPSDataAge.Fresh) {
                this._locationLostCounter = 0;
                this._currentLocation = DateStampedLocation.FromTAIPMessage(message);
                this._locations.PushFront(this._currentLocation);
                if(LocationAcquired != null)
                    LocationAcquired(this, new LocationAcquiredEventArgs(this._currentLocation, locationWasLost));
                return;
            }
            // While no location is valid, the counter is left alone; it only counts NotAvailable
            // messages that arrive while a fix is held.
            if(message.DataAge == TAIPLocationMessage.GPSDataAge.NotAvailable) {
                // Trace with the limit at 5 and the counter at 0: messages one to five compare 0
                // to 4 against 5 and fail, leaving the counter at 5; the sixth compares 5 >= 5 and
                // clears the location. Only a Fresh message sets the counter back to 0.
                if(this.LocationValid) {
                    // if we haven't gotten any good location messages in a while, then we 
                    // can consider the location lost because it will most likely be invalid
                    if(this._locationLostCounter++ >= this.LocationLostCount) {
                        // raise the location lost event
                        // if we still have some garbage messages coming in, then eventually
                        // the location will be re-acquired
                        DateStampedLocation lastLocation = this._currentLocation;
                        // With the current location cleared, LocationValid turns false, so the
                        // next Fresh message reports firstAcquisition as true.
                        this._currentLocation = null;
                        if(LocationLost != null)
                            LocationLost(this, new LocationLostEventArgs(lastLocation));
                    }
                }
                return;
            }
        }

        // public properties

        public Boolean IsStarted { get { return this._started; } }

        /// <summary>
        /// Must be at least 1. Changing it does not reset the running counter, so lowering it can
        /// make the next NotAvailable message trigger a loss.
        /// </summary>
        public int LocationLostCount {
            get { return this._locationLostCount; }
            set {
                if (value <= 0)
                    throw new Exception("Location lost count must be greater than 0");
                this._locationLostCount = value; 
            }
        }

        /// <summary>
        /// Returns the live buffer itself, so callers see and can change the same instance the
        /// handler pushes into.
        /// </summary>
        public CircularBuffer<DateStampedLocation> Locations {
            get {
                return this._locations;
            }
        }

        public String Name {
            get; set;
        }

        public Boolean LocationValid { get { lock(this._locationLock) { return this._currentLocation != null; } } }

        /// <summary>
        /// Returns the current location while one is valid. After a loss it falls back to the
        /// buffer's Front() entry, which still holds the Fresh locations pushed before.
        /// </summary>
        public DateStampedLocation LastKnownLocation {
            get {
                lock(this._getLocationLock) {
                    if(this.LocationValid)
                        return this._currentLocation;
                    else
                        return this._locations.Front();
                }
            }
        }

        /// <summary>
        /// XORs every byte in turn, starting from 0, so an empty array gives 0x00; for example,
        /// {0x41, 0x42} gives 0x03.
        /// </summary>
        public static Byte XORChecksum(Byte[] data) {
            Byte ret = 0x00;
            foreach (Byte b in data) ret ^= b;
            return ret;
        }
    }
}
