/*
 * Tracks one boat tag through a move: it waits for a valid location, acquires an RFID tag, writes
 * an ItemRetrieved observation to the database, waits until the tag is lost, then writes an
 * ItemMoved observation at the latest known position. StateMachineMoveBoat yields WaitFor
 * delegates in that order. Each Start method subscribes the handler for its completion event and
 * begins the asynchronous work. The handlers store results in shared fields (_currentTag,
 * _tagLocation, _error) and then call SetMRE. MoveBoat applies the antenna settings and passes
 * StarterThreadMoveBoat to StartSMTask; Cleanup detaches the per-run handlers and OnError cancels
 * pending RFID operations.
 */
using ZalraRex;
using System;
using System.Collections.Generic;
using RenroVo.Zalrero.TagStructure.NApex;
using static RenleTro.Zalrero.Core.Observation;

namespace AlbeRia
{
    /// <summary>
    /// Meets ISteppingStateMachine through the Tasks enum: GetStates lists its names and
    /// SingleCycle runs one of them by name.
    /// </summary>
    public class StateMachineBoatTracker : StateMachine, ISteppingStateMachine
    {
        /// <summary>
        /// Go runs MoveBoat for MoveBoat and Stop for Stop; these two names are also the stepping
        /// states reported by GetStates.
        /// </summary>
        public enum Tasks { MoveBoat, Stop };

        private SmokerTagRFIDController _rfidControl;
        private LocationControllerDriver.LocationController _locationController;
        private CoreDatabaseControl _databaseControl;
        /// <summary>
        /// Rebuilt by StateMachineMoveBoat before each database write, so it holds the retrieved
        /// observation for the first write and the moved observation for the second.
        /// </summary>
        private BoatInformation _currentBoatInformation;
        /// <summary>
        /// Set by a successful acquire. During the tag-lost wait it is replaced by the lost tag's
        /// location only when that event carries one, or by the last known location when location
        /// is lost first.
        /// </summary>
        private LocationControllerDriver.DateStampedLocation _tagLocation;
        /// <summary>
        /// Stored by the acquire handler and passed to LoseTagAsync as the tag to watch; the
        /// tag-lost handler overwrites it with the tag that event reports.
        /// </summary>
        private NApexTag _currentTag;
        private NApexTag _tagToLose;

        /// <summary>
        /// Defaults to Stop, so calling Go before CurrentTask is set only stops.
        /// </summary>
        private Tasks _currentTask = Tasks.Stop;

        private Antenna _antenna;

        /// <summary>
        /// Lets only one of the tag-lost and location-lost-after-acquire handlers finish the
        /// tag-lost wait: whichever takes _mreLock first sets it, and the other returns.
        /// StartTagLost clears it for each wait.
        /// </summary>
        private bool _mreSet = false;
        private readonly object _mreLock = new object();
        #region AccessProperties

        /// <summary>
        /// Builds the antenna from the configured number, power and sensitivity. Removing each
        /// handler before adding it keeps this instance subscribed at most once.
        /// </summary>
        public StateMachineBoatTracker(SmokerTagRFIDController rfidControl, LocationControllerDriver.LocationController locationController, CoreDatabaseControl databaseControl)
        {
            _name = "State Machine Boat Tracker";
            _rfidControl = rfidControl;
            _locationController = locationController;
            _databaseControl = databaseControl;

            int antennaNumber = AppConfigManager.Configuration.RFIDReaderAntennaNumber;
            double antennaPower = AppConfigManager.Configuration.RFIDReaderAntennaPowerDbm;
            int antennaSensitivity = AppConfigManager.Configuration.RFIDReaderAntennaSensitivity;

            _antenna = new Antenna(
                antennaNumber,
                antennaPower,
                antennaSensitivity);

            _antenna.AntennaSettingUpdateEvent -= _antenna_AntennaSettingUpdateEvent;
            _antenna.AntennaSettingUpdateEvent += _antenna_AntennaSettingUpdateEvent;

            _rfidControl.AcquireTagStatusEvent -= _rfidControl_AcquireTagStatusEvent;
            _rfidControl.AcquireTagStatusEvent += _rfidControl_AcquireTagStatusEvent;

            _rfidControl.LoseTagStatusEvent -= _rfidControl_LoseTagStatusEvent;
            _rfidControl.LoseTagStatusEvent += _rfidControl_LoseTagStatusEvent;

            // The WaitFor fields are bound here rather than at their declarations because C# field
            // initializers cannot refer to instance methods.
            WaitForTagAcquire = StartTagAcquire;
            WaitForTagLost = StartTagLost;
            WaitForLocation = StartLocation;
            WaitForDatabaseUpdate = StartDatabaseUpdate;
        }

        /// <summary>
        /// Pushes the antenna's current number, power and sensitivity to the RFID controller
        /// whenever the Antenna raises its update event.
        /// </summary>
        private void _antenna_AntennaSettingUpdateEvent(Antenna e)
        {
            _rfidControl.SetAntennaConfig(e.AntennaNumber, e.AntennaPower, e.AntennaSensitivity, true);
        }

        /// <summary>
        /// These three properties read and write straight through _antenna, which StartTagAcquire
        /// and StartTagLost hand to the RFID controller.
        /// </summary>
        public int AntennaNumber
        {
            get { return _antenna.AntennaNumber; }
            set { _antenna.AntennaNumber = value; }
        }

        public int AntennaSensitivity
        {
            get { return _antenna.AntennaSensitivity; }
            set { _antenna.AntennaSensitivity = value; }
        }

        public double AntennaPower
        {
            get { return _antenna.AntennaPower; }
            set { _antenna.AntennaPower = value; }
        }

        /// <summary>
        /// Records the reason in _error and calls SetMRE, the same pair the failure handlers below
        /// use.
        /// </summary>
        public void StopWithReason(string reason = "External Stop")
        {
            _error = reason;
            SetMRE();
        }

        public override void Stop()
        {
            StopWithReason("External Stop");
        }

        public override void Go()
        {
            new TraceEntry("Running Task: " + _currentTask.ToString(), System.Diagnostics.TraceLevel.Info, Name);
            switch (_currentTask)
            {
                case Tasks.MoveBoat:
                    MoveBoat();
                    break;
                case Tasks.Stop:
                    Stop();
                    break;
                default:
                    // Reached only for a Tasks value outside the two named members, such as
                    // (Tasks)5 produced by a cast.
                    throw new TraceException(_name, "No New Task Selected");
            }
        }

        #endregion

        #region MoveBoatFunctions

        /// <summary>
        /// Starts a run with the settings the antenna already holds.
        /// </summary>
        public void MoveBoat()
        {
            MoveBoat(AntennaNumber,
                     AntennaPower,
                     AntennaSensitivity);
        }
        /// <summary>
        /// Writes the three settings into _antenna before starting, so the acquire and lose calls
        /// of this run use them.
        /// </summary>
        public void MoveBoat(int antenna, double power, int sensitivity)
        {
            AntennaNumber = antenna;
            AntennaPower = power;
            AntennaSensitivity = sensitivity;
            // Start State Machine
            StartSMTask(StarterThreadMoveBoat);
        }

        /// <summary>
        /// Clears the tag, location and boat data from any earlier run so stale values cannot feed
        /// the new observations.
        /// </summary>
        private void StarterThreadMoveBoat(object data)
        {
            _currentTag = null;
            _tagToLose = null;
            _currentBoatInformation = null;
            _tagLocation = null;

            bool bResult = CallStateMachine(StateMachineMoveBoat);
            // A false result from CallStateMachine skips RaiseCompleteEvent, so completion is
            // raised only for runs that CallStateMachine reports true.
            if (!bResult)
            {
                return;
            }

            RaiseCompleteEvent();
        }

        #endregion

        #region WaitFors
        WaitFor WaitForLocation;
        /// <summary>
        /// Waits with no timeout. If a location is already valid it sets quitBeforeExecute and
        /// attaches no handler; otherwise _locationController_LocationAcquired calls SetMRE when a
        /// location arrives.
        /// </summary>
        private string StartLocation(ref string error, ref bool quitBeforeExecute)
        {
            string thisState = "Start Location";
            try
            {
                _timeoutMS = System.Threading.Timeout.Infinite;
                new TraceEntry("Starting " + thisState, System.Diagnostics.TraceLevel.Info, Name);

                if (_locationController.LocationValid)
                {
                    quitBeforeExecute = true;
                }
                else
                {
                    _locationController.LocationAcquired -= _locationController_LocationAcquired;
                    _locationController.LocationAcquired += _locationController_LocationAcquired;
                }

                new TraceEntry(thisState, System.Diagnostics.TraceLevel.Info, Name);
            }
            catch (Exception ex)
            {
                // Exceptions are traced and copied into error rather than rethrown, and the state
                // name is returned either way.
                new TraceEntry(thisState + " : " + ex.Message, System.Diagnostics.TraceLevel.Info, Name);
                error = ex.Message;
            }

            return thisState;
        }

        WaitFor WaitForTagAcquire;
        WaitFor WaitForTagLost;
        /// <summary>
        /// Two tags match only when both are Zalrero128 with equal HIN, or both are ZalreroTrl128
        /// with equal VIN. Any other tag type never matches, not even itself.
        /// </summary>
        private static bool TagComparator(NApexTag tag1, NApexTag tag2)
        {
            if (tag1 is RenroVo.Zalrero.TagStructure.Zalrero128 sc_128)
            {
                return (tag2 is RenroVo.Zalrero.TagStructure.Zalrero128 sc_128_2) && sc_128.HIN == sc_128_2.HIN;
            }
            else if (tag1 is RenroVo.Zalrero.TagStructure.ZalreroTrl128 sc_128_trl)
            {
                return (tag2 is RenroVo.Zalrero.TagStructure.ZalreroTrl128 sc_128_trl_2) && sc_128_trl.VIN == sc_128_trl_2.VIN;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Waits with no timeout; the wait is answered by the tag-acquired handler or by the
        /// location-lost-before-acquire handler, whichever fires.
        /// </summary>
        private string StartTagAcquire(ref string error, ref bool quitBeforeExecute)
        {
            string thisState = "Start Tag Acquire";
            try
            {
                _timeoutMS = System.Threading.Timeout.Infinite;
                new TraceEntry("Starting " + thisState, System.Diagnostics.TraceLevel.Info, Name);

                _rfidControl.TagAcquiredEvent -= _rfidControl_TagAcquiredEvent;
                _rfidControl.TagAcquiredEvent += _rfidControl_TagAcquiredEvent;

                _locationController.LocationLost -= _locationController_LocationLostBeforeAcquire;
                _locationController.LocationLost += _locationController_LocationLostBeforeAcquire;

                // Passes the antenna, TagComparator and the configured acquire debounce count to
                // the controller's asynchronous acquire.
                _rfidControl.AcquireTagAsync(_antenna, (tag1, tag2) => TagComparator(tag1, tag2), AppConfigManager.Configuration.RFIDReaderConnectionAcquiredDebounceCount);

                new TraceEntry(thisState, System.Diagnostics.TraceLevel.Info, Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(thisState + " : " + ex.Message, System.Diagnostics.TraceLevel.Info, Name);
                error = ex.Message;
            }

            return thisState;
        }
        private string StartTagLost(ref string error, ref bool quitBeforeExecute)
        {
            string thisState = "Start Tag Lost";
            try
            {
                // Cleared under the lock before the handlers are attached, so the first tag-lost
                // or location-lost callback of this wait can claim it.
                lock(_mreLock)
                {
                    _mreSet = false;
                }
                _timeoutMS = System.Threading.Timeout.Infinite;
                new TraceEntry("Starting " + thisState, System.Diagnostics.TraceLevel.Info, Name);

                _rfidControl.TagLostEvent -= _rfidControl_TagLostEvent;
                _rfidControl.TagLostEvent += _rfidControl_TagLostEvent;

                _locationController.LocationLost -= _locationController_LocationLostAfterAcquire;
                _locationController.LocationLost += _locationController_LocationLostAfterAcquire;

                // Watches _currentTag, the tag stored by the acquire handler, using the lost
                // debounce in milliseconds from configuration.
                _rfidControl.LoseTagAsync(_antenna, _currentTag, (tag1, tag2) => TagComparator(tag1, tag2), AppConfigManager.Configuration.RFIDReaderConnectionLostDebounceMS);

                new TraceEntry(thisState, System.Diagnostics.TraceLevel.Info, Name);
            }
            catch(Exception ex)
            {
                new TraceEntry(thisState + " : " + ex.Message, System.Diagnostics.TraceLevel.Info, Name);
                error = ex.Message;
            }

            return thisState;
        }

        WaitFor WaitForDatabaseUpdate;
        /// <summary>
        /// The only Start method with a finite timeout, DatabaseWriteTimeoutMS. It sends
        /// _currentBoatInformation, so the iterator must build that object before yielding this
        /// WaitFor.
        /// </summary>
        private string StartDatabaseUpdate(ref string error, ref bool quitBeforeExecute)
        {
            string thisState = "Start Database Update";
            try
            {
                _timeoutMS = AppConfigManager.Configuration.DatabaseWriteTimeoutMS;
                new TraceEntry("Starting " + thisState, System.Diagnostics.TraceLevel.Info, Name);

                _databaseControl.BoatInformationUpdateCompleteEvent -= _databaseControl_BoatInformationUpdateCompleteEvent;
                _databaseControl.BoatInformationUpdateCompleteEvent += _databaseControl_BoatInformationUpdateCompleteEvent;

                _databaseControl.UpdateBoatInformationAsync(_currentBoatInformation);

                new TraceEntry(thisState, System.Diagnostics.TraceLevel.Info, Name);
            }
            catch(Exception ex)
            {
                new TraceEntry(thisState + " : " + ex.Message, System.Diagnostics.TraceLevel.Info, Name);
                error = ex.Message;
            }

            return thisState;
        }
        #endregion

        #region State_Machines
        /// <summary>
        /// Each yield return hands one WaitFor to CallStateMachine; the code after a yield runs
        /// only when the iterator is resumed.
        /// </summary>
        private IEnumerable<WaitFor> StateMachineMoveBoat()
        {           
            RaiseStatusIndicatorEvent("Waiting For Location", "In Progress...", StatusIndicator.Colors.Yellow);
            yield return WaitForLocation;
            RaiseStatusIndicatorEvent("Waiting For Location", "Completed", StatusIndicator.Colors.Green);
            RaiseStatusIndicatorEvent("Waiting For Tag", "In Progress...", StatusIndicator.Colors.Yellow);
            yield return WaitForTagAcquire;
            RaiseStatusEvent(string.Format("Tag Acquired: {0}", _currentTag));
            RaiseStatusIndicatorEvent("Waiting For Tag", "Completed", StatusIndicator.Colors.Green);

            _currentBoatInformation = new BoatInformation();
            _currentBoatInformation.UpdateType = ObservationType.ItemRetrieved;
            _currentBoatInformation.TagInformation = _currentTag;
            _currentBoatInformation.LastMoveInformation = _tagLocation;
            
            // A null location ends the iterator here: no retrieved observation is written and no
            // tag-lost wait starts. This happens when the acquire handler got an error or a null
            // location, because StarterThreadMoveBoat nulled _tagLocation and the handler never
            // set it.
            if (_tagLocation != null) 
            {
                new TraceEntry(
                    $"Sending tag acquired observation for tag: {_currentBoatInformation.TagInformation}" +
                    $" with a latitude and longitude of: {_tagLocation.latitude}, {_tagLocation.longitude}" +
                    $" and an observation type of: {_currentBoatInformation.UpdateType}",
                    System.Diagnostics.TraceLevel.Info,
                    Name);
            } 
            else 
            {
                new TraceEntry("Tag acquired but location was null, skipping database update", System.Diagnostics.TraceLevel.Warning, Name);
                yield break;
            }

            RaiseStatusIndicatorEvent("Waiting For Tag Observation Update", "In Progress...", StatusIndicator.Colors.Yellow);
            yield return WaitForDatabaseUpdate;
            RaiseStatusIndicatorEvent("Waiting For Tag Observation Update", "Completed", StatusIndicator.Colors.Green);

            // Snapshot taken before the wait because the tag-lost handler overwrites _currentTag.
            _tagToLose = _currentTag;
            yield return WaitForTagLost;
            // LocationValid tells a real tag loss from the location-lost path; both outcomes are
            // shown green.
            if (_locationController.LocationValid)
            {
                RaiseStatusEvent(string.Format("Tag Lost: {0}", _tagToLose));
                RaiseStatusIndicatorEvent("Waiting For Tag Lost", "Completed", StatusIndicator.Colors.Green);
            } else {
                RaiseStatusIndicatorEvent("Waiting For Tag Lost", "Lost Location", StatusIndicator.Colors.Green);
            }

            // Here _tagLocation is one of three values: the lost tag's location, the last known
            // location after a location loss, or, when the tag-lost event had no location, still
            // the acquisition location. Only a null last known location skips the moved
            // observation.
            if (_tagLocation != null)
            {
                _currentBoatInformation = new BoatInformation();
                _currentBoatInformation.UpdateType = ObservationType.ItemMoved;
                _currentBoatInformation.TagInformation = _tagToLose;
                _currentBoatInformation.LastMoveInformation = _tagLocation;
                new TraceEntry("Sending tag lost observation for tag: " + 
                    _currentBoatInformation.TagInformation
                    + $" at ({_tagLocation.latitude}, {_tagLocation.longitude})"
                    + $" observation type: {_currentBoatInformation.UpdateType}", 
                    System.Diagnostics.TraceLevel.Info, Name);
                RaiseStatusIndicatorEvent("Waiting For Tag Observation Update", "In Progress...", StatusIndicator.Colors.Yellow);
                yield return WaitForDatabaseUpdate;
                RaiseStatusIndicatorEvent("Waiting For Tag Observation Update", "Completed", StatusIndicator.Colors.Green);
            } 

        }

        #endregion


        #region SteppingInterface

        /// <summary>
        /// Selects what Go runs; SingleCycle sets it from a state name.
        /// </summary>
        public Tasks CurrentTask
        {
            get
            {
                return _currentTask;
            }
            set
            {
                _currentTask = value;
            }
        }

        #endregion

        #region Event_Callbacks

        /// <summary>
        /// Both status handlers forward the controller's progress text as a yellow indicator; they
        /// are attached once in the constructor and never detached.
        /// </summary>
        private void _rfidControl_LoseTagStatusEvent(object sender, LoseTagStatusEventArgs args)
        {
            RaiseStatusIndicatorEvent("(Deacquire Tag): " + args.status, "", StatusIndicator.Colors.Yellow);
        }

        private void _rfidControl_AcquireTagStatusEvent(object sender, AcquireTagStatusEventArgs args)
        {
            RaiseStatusIndicatorEvent("(Acquire Tag): " + args.status, "", StatusIndicator.Colors.Yellow);
        }

        private void _locationController_LocationAcquired(object sender, LocationControllerDriver.LocationAcquiredEventArgs args)
        {
            new TraceEntry($"Location acquired: {args.location}", System.Diagnostics.TraceLevel.Info, Name);
            SetMRE();
        }

        /// <summary>
        /// A failed write copies errorString into _error. Both outcomes end with SetMRE, which also
        /// happens when the write exceeds DatabaseWriteTimeoutMS.
        /// </summary>
        private void _databaseControl_BoatInformationUpdateCompleteEvent(object sender, CoreDatabaseControl.BoatInformationUpdateCompleteEventArgs args)
        {
            if (args.error)
            {
                new TraceEntry(
                    "Database update completed with error : " + args.errorString,
                    System.Diagnostics.TraceLevel.Info, 
                    Name);
                _error = args.errorString;
            } 
            else 
            {
                new TraceEntry(
                    "Database update completed successfully",
                    System.Diagnostics.TraceLevel.Info,
                    Name);
            }
            SetMRE();
        }

        /// <summary>
        /// Re-raised with the controller's own args, and only for an acquire that succeeded with a
        /// location.
        /// </summary>
        public SmokerTagRFIDController.TagAcquiredEventHandler TagAcquiredEvent;
        /// <summary>
        /// Every path ends in SetMRE. On an error or null location, _currentTag and _tagLocation
        /// stay null from StarterThreadMoveBoat, so StateMachineMoveBoat stops after the acquire
        /// step.
        /// </summary>
        private void _rfidControl_TagAcquiredEvent(object sender, TagAcquiredEventArgs args)
        {
            if (args.error)
            {
                _error = args.errorString;
                new TraceEntry("AcquireTagAsync completed with error: " + args.errorString, System.Diagnostics.TraceLevel.Error, Name);
            }
            else
            {
                if (args.location != null)
                {
                    new TraceEntry(
                        $"AcquireTagAsync completed with no error. Acquired tag {args.tag} " +
                        $"at ({args.location.latitude},{args.location.longitude}) " +
                        $"on {args.location.DateTimeStamp}",
                        System.Diagnostics.TraceLevel.Info,
                        Name);
                    _currentTag = args.tag;
                    _tagLocation = args.location;
                    TagAcquiredEvent?.Invoke(
                        this, args

                        );
                } 
                else 
                {
                    new TraceEntry(
                        $"AcquireTagAsync completed but location was null for tag {args.tag}",
                        System.Diagnostics.TraceLevel.Warning,
                        Name);
                    _error = "Location was null on tag acquire";
                }
            }
            SetMRE();
        }


        /// <summary>
        /// Re-raised only on the non-error path, and only when this handler wins the _mreSet check.
        /// </summary>
        public SmokerTagRFIDController.TagLostEventHandler TagLostEvent;
        private void _rfidControl_TagLostEvent(object sender, TagLostEventArgs args)
        {
            // The error path calls SetMRE without checking or setting _mreSet.
            if (args.error)
            {
                _error = args.errorString;
                new TraceEntry("LoseTagAsync completed with error: " + args.errorString, System.Diagnostics.TraceLevel.Error, Name);
                SetMRE();
            }
            else
            {
                new TraceEntry($"LoseTagAsync completed with no error.", System.Diagnostics.TraceLevel.Info, Name);

                // Avoid tag lost being raised twice.
                lock (_mreLock)
                {
                    // Returns without raising or signalling when a location-lost callback or an
                    // earlier tag-lost event already claimed this wait.
                    if (_mreSet)
                        return;
                    _mreSet = true;

                    if (args.location != null)
                    {
                        _currentTag = args.tag;
                        _tagLocation = args.location;
                    } 
                    else 
                    {
                        new TraceEntry(
                            $"LoseTagAsync completed but location was null for tag {args.tag}", 
                            System.Diagnostics.TraceLevel.Warning, 
                            Name);
                    }
                }
                // Invoked outside the lock so subscribers never run while _mreLock is held.
                TagLostEvent?.Invoke(this, args);
                SetMRE();
            }
        }

        // This is used to forcefully set the MRE early when no Tag is acquired at all.
        private void _locationController_LocationLostBeforeAcquire(object sender, LocationControllerDriver.LocationLostEventArgs args)
        {
            new TraceEntry("Location lost!", System.Diagnostics.TraceLevel.Error, Name);
            // Unlike the after-acquire handler, this sets _error, since no tag has been read.
            _error = "Location lost";
            SetMRE();
        }

        // This is used to forcefully set the MRE early when the location is lost before the acquired Tag is lost.
        private void _locationController_LocationLostAfterAcquire(object sender, LocationControllerDriver.LocationLostEventArgs args)
        {
            new TraceEntry("Location lost!", System.Diagnostics.TraceLevel.Error, Name);
            lock (_mreLock)
            {
                if (_mreSet)
                    return;
                _mreSet = true;
                // The last known location becomes the position of the moved observation; if it is
                // null, StateMachineMoveBoat writes no moved observation.
                _tagLocation = args.lastKnownLocation;
            }
            SetMRE();
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Detaches only the handlers the Start methods attach; the antenna and status handlers
        /// from the constructor stay subscribed.
        /// </summary>
        protected override void Cleanup()
        {
            _locationController.LocationAcquired -= _locationController_LocationAcquired;
            _locationController.LocationLost -= _locationController_LocationLostBeforeAcquire;
            _locationController.LocationLost -= _locationController_LocationLostAfterAcquire;

            _rfidControl.TagAcquiredEvent -= _rfidControl_TagAcquiredEvent;
            _rfidControl.TagLostEvent -= _rfidControl_TagLostEvent;

            _databaseControl.BoatInformationUpdateCompleteEvent -= _databaseControl_BoatInformationUpdateCompleteEvent;
        }
        /// <summary>
        /// Cancels both the acquire and the lose operation, whichever step the error came from.
        /// </summary>
        protected override void OnError()
        {
            _rfidControl.CancelAcquireTagAsync();
            _rfidControl.CancelLoseTagAsync();
        }

        #region SteppingStateMachine
        public override string CurrentStatus()
        {
            return _currentTask.ToString();
        }

        public override void StartSingleStepping(string State)
        {
            // Nothing Required 
        }

        /// <summary>
        /// Enum.Parse is case-sensitive and throws ArgumentException for an unknown name. For
        /// example, "MoveBoat" selects Tasks.MoveBoat and Go starts a run, while the numeric string
        /// "1" parses to Stop.
        /// </summary>
        public override void SingleCycle(string State)
        {
            _currentTask = (Tasks)Enum.Parse(typeof(Tasks), State);
            Go();
        }

        /// <summary>
        /// Returns the names in declaration order: MoveBoat, then Stop.
        /// </summary>
        public override string[] GetStates()
        {
            return Enum.GetNames(typeof(Tasks));
        }
        #endregion 
        #endregion
    }
}
