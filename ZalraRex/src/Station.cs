namespace ZalraRex
{
    /// <summary>
    /// Concrete station. The constructors chain, so each one only overrides the fields it adds.
    /// </summary>
    public class Station : StationBase
    {
        /// <summary>
        /// fills in the basic data, mainly used for making blank stations.
        /// </summary>
        public Station()
        {
            _name = string.Empty;
            _stationNumber = -1;
            _stateMachine = null;
            _isEmpty = false;
            _isLastStation = false;
            _isRequired = false;
            _status = null;
        }

        /// <summary>
        /// Constructor for normal station -- uses its own status.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="StationNumber"></param>
        public Station(string Name, int StationNumber)
            : this()
        {
            _name = Name;
            _stationNumber = StationNumber;
            // Each named station gets its own Status object, named after its station number.
            _status = new Status(string.Format("Station {0} Status", _stationNumber));
        }
        /// <summary>
        /// Constructor for an empty Station - uses its own status.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="StationNumber"></param>
        /// <param name="IsEmpty"></param>
        public Station(string Name, int StationNumber, bool IsEmpty)
            : this(Name, StationNumber)
        {
            _isEmpty = IsEmpty;
        }

        /// <summary>
        /// Constructor for an empty Station -- uses its own status.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="StationNumber"></param>
        /// <param name="IsEmpty"></param>
        /// <param name="IsLastStation"></param>
        public Station(string Name, int StationNumber, bool IsEmpty, bool IsLastStation)
            : this(Name, StationNumber, IsEmpty)
        {
            _isLastStation = IsLastStation;
        }

        /// <summary>
        /// Creates a standard Station -- which has its own status.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="StationNumber"></param>
        /// <param name="StateMachine"></param>
        public Station(string Name, int StationNumber, StateMachine StateMachine)
            : this(Name, StationNumber)
        {
            _stateMachine = StateMachine;
        }

        /// <summary>
        /// Creates a standard last station -- with its own status.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="StationNumber"></param>
        /// <param name="StateMachine"></param>
        /// <param name="IsLastStation"></param>
        public Station(string Name, int StationNumber, StateMachine StateMachine, bool IsLastStation)
            : this(Name, StationNumber, StateMachine)
        {
            _isLastStation = IsLastStation;
        }

        /// <summary>
        /// Creates a standard last station that uses an external status object.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="StationNumber"></param>
        /// <param name="StateMachine"></param>
        public Station(string Name, int StationNumber, StateMachine StateMachine, bool IsLastStation, Status Status)
            : this(Name, StationNumber, StateMachine,IsLastStation)
        {
            _status = Status;
        }


    }
}
