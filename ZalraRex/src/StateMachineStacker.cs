/*
 * Drives a stacker's up, down, direction and slow-speed outputs from its empty and lower
 * over-travel inputs, optionally interlocked with a locking door. The state commands hand a
 * starter method to StartSMTask. Each starter first locks or unlocks the door through
 * DoorLockUnlock, then passes an iterator of WaitFor steps to CallStateMachine. Each move start
 * method subscribes an input edge handler and starts the motor; the handler stops the motor and
 * calls SetMRE, and Cleanup removes the handlers. _timeoutMS is shared state, written by starters
 * and start methods before each step. MoveToBottom, TimedMoveDownSlow and the Unsynchronized
 * methods drive the motor directly, outside that machinery.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using System.Diagnostics;
using LogixInterfaceDotNet;
using MetroFramework.Forms;

namespace ZalraRex
{
    public class StateMachineStacker : StateMachine, IStacker
    {
        /// <summary>
        /// Guards moves by position: up moves run only while this input is off and end on its
        /// NowOn; MoveDownNext runs only while it is on and ends on its NowOff.
        /// </summary>
        private InputPoint _stackerEmptyInput;
        /// <summary>
        /// Downward moves run only while this input is off; the over-travel and MoveToBottom moves
        /// end when it turns on.
        /// </summary>
        private InputPoint _stackerOverTravelInput;
        private OutputPoint _stackerMoveUpOutput;
        private OutputPoint _stackerMoveDownOutput;
        /// <summary>
        /// On only during up moves; MoveDown and StopMove both turn it off.
        /// </summary>
        private OutputPoint _stackerDirectionClockWiseOutput;
        /// <summary>
        /// Driven only through the MoveSpeed setter: on for SLOW, off for FAST.
        /// </summary>
        private OutputPoint _stackerMoveSlowOutput;
        private StateMachineLockingDoor _door;
        /// <summary>
        /// Copied into _timeoutMS before an up or down step, except when CurrentState is
        /// MoveToEmpty.
        /// </summary>
        private int _stackerMoveTimeoutMS;
        /// <summary>
        /// Used for the over-travel step and also for up moves started while CurrentState is
        /// MoveToEmpty.
        /// </summary>
        private int _stackerLowerOverTravelPositionTimeoutMS;
        /// <summary>
        /// The constructor writes this field directly, so the slow output is not driven until the
        /// MoveSpeed setter is first used.
        /// </summary>
        private Speeds _moveSpeed;


        /// <summary>
        /// Raised only by the direct MoveToBottom path, never by the state-machine moves.
        /// </summary>
        public event EnhancedEventHandler MoveToBottomComplete;


        /// <summary>
        /// Each WaitFor wraps one Start method, and the StateMachine iterators yield these same
        /// instances on every run.
        /// </summary>
        private WaitFor WaitForStackerMoveUp;
        private WaitFor WaitForStackerMoveDown;
        private WaitFor WaitForStackerMoveOverTravel;
        private WaitFor WaitForDoor;

        /// <summary>
        /// Starts in MoveToOverTravel at slow speed; without the Door overload _door stays null, and
        /// DoorLockUnlock then lets every state-machine move go without a door.
        /// </summary>
        public StateMachineStacker(string Name, SafetySystem Safety, InputPoint StackerEmpty, InputPoint StackerOverTravel, OutputPoint StackerMoveUp,
            OutputPoint StackerMoveDown, OutputPoint StackerDirectionClockWise, OutputPoint StackerMoveSlow, int StackerMoveTimeoutMS,
            int StackerLowerOverTravelPositionTimeoutMS)
        {
            _safetyManager = Safety;
            _name = Name;
            CurrentState = States.MoveToOverTravel;
            _stackerEmptyInput = StackerEmpty;
            _stackerOverTravelInput = StackerOverTravel;
            _stackerMoveUpOutput = StackerMoveUp;
            _stackerMoveSlowOutput = StackerMoveSlow;
            _stackerMoveDownOutput = StackerMoveDown;
            _stackerDirectionClockWiseOutput = StackerDirectionClockWise;
            _stackerMoveTimeoutMS = StackerMoveTimeoutMS;
            _stackerLowerOverTravelPositionTimeoutMS = StackerLowerOverTravelPositionTimeoutMS;
            _moveSpeed = Speeds.SLOW;
            WaitForStackerMoveUp = new WaitFor(StartStackerMoveUp);
            WaitForStackerMoveDown = new WaitFor(StartStackerMoveDown);
            WaitForStackerMoveOverTravel = new WaitFor(StartStackerLowerOverTravel);
            WaitForDoor = new WaitFor(StartDoor);
        }
        /// <summary>
        /// Supplies _door after the shared constructor has run, so every other field is set up the
        /// same way with or without a door.
        /// </summary>
        public StateMachineStacker(string Name, SafetySystem Safety, InputPoint StackerEmpty, InputPoint StackerOverTravel, OutputPoint StackerMoveUp,
            OutputPoint StackerMoveDown, OutputPoint StackerDirectionClockWise, OutputPoint StackerMoveSlow, int StackerMoveTimeoutMS, int StackerLowerOverTravelPositionTimeoutMS,
            StateMachineLockingDoor Door)
            : this(Name, Safety, StackerEmpty, StackerOverTravel, StackerMoveUp, StackerMoveDown, StackerDirectionClockWise, StackerMoveSlow,
            StackerMoveTimeoutMS, StackerLowerOverTravelPositionTimeoutMS)
        {
            _door = Door;
        }

        public enum Speeds { FAST, SLOW }

        /// <summary>
        /// Go picks a command from CurrentState.
        /// </summary>
        public enum States
        {
            MoveUpNext, MoveDownNext, MoveToOverTravel, MoveToEmpty, Stop, LockDoor, UnLockDoor
        }

        public InputPoint StackerEmptyInput
        {
            get
            {
                return _stackerEmptyInput;
            }
        }

        public InputPoint StackerOverTravelInput
        {
            get
            {
                return _stackerOverTravelInput;
            }
        }

        public OutputPoint StackerMoveUpOutput
        {
            get
            {
                return _stackerMoveUpOutput;
            }
        }

        public OutputPoint StackerMoveDownOutput
        {
            get
            {
                return _stackerMoveDownOutput;
            }
        }

        public OutputPoint StackerMoveSlowOutput
        {
            get
            {
                return _stackerMoveSlowOutput;
            }
        }

        public OutputPoint StackerDirectionClockWiseOutput
        {
            get
            {
                return _stackerDirectionClockWiseOutput;
            }
        }

        public StateMachineLockingDoor LockingDoor
        {
            get
            {
                return _door;
            }
        }

        /// <summary>
        /// Read by Go to pick a command and by MoveUpNextStarterThread to choose a timeout. Nothing
        /// in this class changes it after the constructor.
        /// </summary>
        public States CurrentState
        {
            get;
            set;
        }

        /// <summary>
        /// Setting it writes the hardware at once; for example, Speeds.FAST turns the slow output
        /// off before the next move starts.
        /// </summary>
        public Speeds MoveSpeed
        {
            get
            {
                return _moveSpeed;
            }
            set
            {
                _moveSpeed = value;
                if (_moveSpeed == Speeds.SLOW)
                {
                    _stackerMoveSlowOutput.TurnOn();
                }
                else
                {
                    _stackerMoveSlowOutput.TurnOff();
                }
            }
        }

        public void MoveUpNext()
        {
            StartSMTask(new WaitCallback(MoveUpNextStarterThread));
        }

        public void MoveDownNext()
        {
            StartSMTask(new WaitCallback(MoveDownNextStarterThread));
        }

        /// <summary>
        /// Runs the state-machine over-travel move; MoveToBottom is the direct, fast version of the
        /// same travel.
        /// </summary>
        public void MoveToOverTravel()
        {
            StartSMTask(new WaitCallback(MoveToBottomStarterThread));
        }

        /// <summary>
        /// Does nothing when over-travel is already on, so no MoveToBottomComplete is raised in
        /// that case. The move starts before the handler is attached.
        /// </summary>
        public void MoveToBottom()
        {
            if (_stackerOverTravelInput.Off)
            {
                UnsynchronizedFastMoveDown();
                _stackerOverTravelInput.NowOn += new UpdateIOPointState(_stackerOverTravelInputFastMoveDown_NowOn);
            }
        }

        /// <summary>
        /// Removes itself first so it fires once per MoveToBottom call. Removing with a new
        /// delegate works because delegates compare equal by target and method.
        /// </summary>
        private void _stackerOverTravelInputFastMoveDown_NowOn()
        {
            _stackerOverTravelInput.NowOn -= new UpdateIOPointState(_stackerOverTravelInputFastMoveDown_NowOn);
            MoveToBottomComplete?.Invoke(new EventParams(_name, "At Bottom"));
        }

        /// <summary>
        /// Shares MoveUpNextStarterThread with MoveUpNext; it gets the over-travel timeout only
        /// when CurrentState is MoveToEmpty, as when reached through Go.
        /// </summary>
        public void MoveToEmpty()
        {
            StartSMTask(new WaitCallback(MoveUpNextStarterThread));
        }

        /// <summary>
        /// Use for deparalleling rolls to increase throughput
        /// </summary>
        public void TimedMoveDownSlow(int MoveTimeMS)
        {
            // Blocks the calling thread for MoveTimeMS, and no input edge can end the move early.
            // The speed is set before MoveDown so the move starts slow.
            MoveSpeed = Speeds.SLOW;
            MoveDown();
            Thread.Sleep(MoveTimeMS);
            StopMove();
        }

        public override void Stop()
        {
            StartSMTask(new WaitCallback(StopStarterThread));
        }

        public void LockDoor()
        {
            // The bool travels as the task data and is unboxed in LockDoorStarterThread: true
            // locks, false unlocks.
            StartSMTask(new WaitCallback(LockDoorStarterThread), true);
        }

        public void UnLockDoor()
        {
            StartSMTask(new WaitCallback(LockDoorStarterThread), false);
        }

        //Synchronized by calling routine
        public void UnsynchronizedFastMoveDown()
        {
            if (_stackerOverTravelInput.Off)
            {
                // With a door, requests the lock, then polls up to 10 x 100 ms (about 1 s) for the
                // locked input before moving.
                _door?.DoorLockOutput.TurnOn();
                MoveSpeed = Speeds.FAST;
                for (int i = 0; i < 10; i++)
                {
                    if (_door == null || _door.DoorLockedInput.On)
                    {
                        break;
                    }
                    Thread.Sleep(100);
                }
                // If the door has not reported locked after the ten polls, MoveDown's own
                // interlock throws a TraceException instead of moving.
                MoveDown();
            }
        }

        //Synchronized by calling routine
        public void UnsynchronizedFastMoveUp()
        {
            // Mirrors the fast move down but is guarded by the empty input. For example, if the
            // locked input comes on at the second poll, the loop exits after one 100 ms sleep.
            if (_stackerEmptyInput.Off)
            {
                _door?.DoorLockOutput.TurnOn();
                MoveSpeed = Speeds.FAST;
                for (int i = 0; i < 10; i++)
                {
                    if (_door == null || _door.DoorLockedInput.On)
                    {
                        break;
                    }
                    Thread.Sleep(100);
                }
                MoveUp();
            }
        }

        public override void Go()
        {
            new TraceEntry("Running State: " + CurrentState.ToString(), TraceLevel.Info, this.Name);

            // Every States value has a case, so the default is reached only by a value cast from
            // outside the enum.
            switch (CurrentState)
            {
                case States.MoveUpNext:
                    MoveUpNext();
                    break;

                case States.MoveDownNext:
                    MoveDownNext();
                    break;

                case States.MoveToOverTravel:
                    MoveToOverTravel();
                    break;

                case States.MoveToEmpty:
                    MoveToEmpty();
                    break;

                case States.Stop:
                    Stop();
                    break;

                case States.LockDoor:
                    LockDoor();
                    break;

                case States.UnLockDoor:
                    UnLockDoor();
                    break;

                default:
                    throw new TraceException(_name, "No New State Selected");
            }
        }

        #region StateMachine based Methods

        private void MoveUpNextStarterThread(object data)
        {
            // The door must lock first; a stacker without a door moves straight away.
            if (!DoorLockUnlock(true))
            {
                return;
            }

            // Set after DoorLockUnlock because StartDoor overwrites _timeoutMS with
            // Timeout.Infinite. StartStackerMoveUp does not set it, so this value governs the up
            // step.
            if (CurrentState == States.MoveToEmpty)
            {
                _timeoutMS = _stackerLowerOverTravelPositionTimeoutMS;
            }
            else
            {
                _timeoutMS = _stackerMoveTimeoutMS;
            }

            if (!CallStateMachine(new StateMachineMethod(StateMachineStackerMoveUp), true))
            {
                return;
            }

            // Runs even when the iterator yielded nothing, so the motion outputs end up off in
            // either case.
            StopMove();
        }

        private void MoveDownNextStarterThread(object data)
        {
            if (!DoorLockUnlock(true))
            {
                return;
            }

            if (!CallStateMachine(new StateMachineMethod(StateMachineStackerMoveDown), true))
            {
                return;
            }

            StopMove();
        }

        /// <summary>
        /// Unlike the other move starters, it catches exceptions and reports them through
        /// RaiseErrorEvent.
        /// </summary>
        private void MoveToBottomStarterThread(object data)
        {
            try
            {

                if (!DoorLockUnlock(true))
                {
                    return;
                }

                if (!CallStateMachine(new StateMachineMethod(StateMachineStackerMoveOverTravel), true))
                {
                    return;
                }

                StopMove();
            }
            catch (Exception ex)
            {
                RaiseErrorEvent(ex.Message);
            }
        }

        private void StopStarterThread(object data)
        {
            // Stops motion and calls SetMRE directly, with no door step and no CallStateMachine.
            StopMove();
            SetMRE();
        }

        private void LockDoorStarterThread(object data)
        {
            try
            {
                // RaiseCompleteEvent fires only when DoorLockUnlock returns true. Exceptions,
                // including a failed cast of non-bool data, are reported with a door prefix.
                if (DoorLockUnlock((bool)data))
                {
                    RaiseCompleteEvent();
                }
            }
            catch (Exception ex)
            {
                RaiseErrorEvent("Door Lock Error: " + ex.Message);
            }
        }

        #endregion StateMachine based Methods

        #region Delegates

        /// <summary>
        /// Returns true with no door, so a stacker without one moves straight away.
        /// </summary>
        private bool DoorLockUnlock(bool Lock)
        {
            if (_door == null)
            {
                new TraceEntry("Stacker Doesn't have a door", TraceLevel.Info, this.Name);
                return true;
            }
            else
            {
                // Set before the door step so the _door.Go() in StartDoor acts on the requested
                // direction.
                _door.IntendToLock = Lock;

                if (!CallStateMachine(new StateMachineMethod(StateMachineDoor)))
                {
                    return false;
                }

                return true;
            }
        }

        private string StartStackerMoveUp(ref string error, ref bool QuitBeforeExecute)
        {
            string RetVal = "Stacker Move Up";
            // On an exception the message goes back through the ref error argument, and RetVal is
            // returned either way.
            base.RaiseStatusEvent(RetVal);
            try
            {
                new TraceEntry(string.Format("Starting {0}", RetVal), TraceLevel.Info, this.Name);
                // Subscribed before MoveUp so an edge arriving just after the motor starts is not
                // missed. If MoveUp throws on the door interlock, the handler stays attached until
                // Cleanup.
                _stackerEmptyInput.NowOn += new UpdateIOPointState(_stackerEmptyInput_NowOn);
                MoveUp();
                new TraceEntry(RetVal, TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(RetVal + ": " + ex.Message, TraceLevel.Info, this.Name);
                error = ex.Message;
            }

            return RetVal;
        }

        private string StartStackerMoveDown(ref string error, ref bool QuitBeforeExecute)
        {
            string RetVal = "Stacker Move Down";
            base.RaiseStatusEvent(RetVal);
            try
            {
                // The down step sets its own timeout here, while the up step relies on its
                // starter.
                _timeoutMS = _stackerMoveTimeoutMS;
                new TraceEntry(string.Format("Starting {0}", RetVal), TraceLevel.Info, this.Name);
                _stackerEmptyInput.NowOff += new UpdateIOPointState(_stackerEmptyInput_NowOff);
                MoveDown();
                new TraceEntry(RetVal, TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(RetVal + ": " + ex.Message, TraceLevel.Info, this.Name);
                error = ex.Message;
            }

            return RetVal;
        }

        private string StartStackerLowerOverTravel(ref string error, ref bool QuitBeforeExecute)
        {
            string RetVal = "Stacker Move To Lower Over Travel";
            base.RaiseStatusEvent(RetVal);
            try
            {
                // Written here rather than in the starter, so this step always uses the
                // over-travel timeout.
                _timeoutMS = _stackerLowerOverTravelPositionTimeoutMS;
                new TraceEntry(string.Format("Starting {0}", RetVal), TraceLevel.Info, this.Name);
                _stackerOverTravelInput.NowOn += new UpdateIOPointState(_stackerOverTravelInput_NowOn);
                MoveDown();
                new TraceEntry(RetVal, TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(RetVal + ": " + ex.Message, TraceLevel.Info, this.Name);
                error = ex.Message;
            }

            return RetVal;
        }

        private string StartDoor(ref string error, ref bool QuitBeforeExecute)
        {
            string RetVal = "Lock/unlock Stacker door";
            base.RaiseStatusEvent(RetVal);
            try
            {
                // Timeout.Infinite is -1, so the door step is not bounded by either stacker move
                // timeout; it ends through _door_StateMachineCompleteEvent.
                _timeoutMS = Timeout.Infinite;
                new TraceEntry(string.Format("Starting {0} to {1}", RetVal, (_door.IntendToLock ? "Lock" : "Unlock")), TraceLevel.Info, this.Name);
                // Attached before Go so a completion raised during Go is still caught.
                _door.StateMachineCompleteEvent += new EnhancedEventHandler(_door_StateMachineCompleteEvent);
                _door.Go();
                new TraceEntry(RetVal, TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(RetVal + ": " + ex.Message, TraceLevel.Info, this.Name);
                error = ex.Message;
            }

            return RetVal;
        }
        #endregion Delegates

        #region StateMachine Methods

        private IEnumerable<WaitFor> StateMachineStackerMoveUp()
        {
            new TraceEntry("Starting Stacker Move Up", TraceLevel.Info, this.Name);
            // If the empty input is already on, nothing is yielded, so no move starts and the
            // starter goes straight to StopMove.
            if (_stackerEmptyInput.Off)
            {
                yield return WaitForStackerMoveUp;
            }
        }

        private IEnumerable<WaitFor> StateMachineStackerMoveDown()
        {
            new TraceEntry("Starting Stacker Move Down", TraceLevel.Info, this.Name);
            // Detaches any pending MoveToBottom handler so a fast move already under way cannot
            // raise MoveToBottomComplete after this move takes over.
            _stackerOverTravelInput.NowOn -= new UpdateIOPointState(_stackerOverTravelInputFastMoveDown_NowOn);
            // Both inputs must agree: not at over-travel and empty input on. For example, with the
            // empty input off, nothing is yielded and the stacker does not move.
            if (_stackerOverTravelInput.Off && _stackerEmptyInput.On)
            {
                yield return WaitForStackerMoveDown;
            }
        }

        private IEnumerable<WaitFor> StateMachineStackerMoveOverTravel()
        {
            new TraceEntry("Starting Stacker Move To Over Travel", TraceLevel.Info, this.Name);
            _stackerOverTravelInput.NowOn -= new UpdateIOPointState(_stackerOverTravelInputFastMoveDown_NowOn);
            if (_stackerOverTravelInput.Off)
            {
                yield return WaitForStackerMoveOverTravel;
            }
        }

        private IEnumerable<WaitFor> StateMachineDoor()
        {
            new TraceEntry("Starting Stacker Lock Door", TraceLevel.Info, this.Name);
            // Yields exactly one door step, with no input guard.
            yield return WaitForDoor;
        }

        #endregion StateMachine Methods

        #region Machine Level Methods

        private void MoveUp()
        {
            new TraceEntry("MoveUp Called", TraceLevel.Info, this.Name);

            // Interlock: with a door present, its locked input must be on, and a TraceException is
            // thrown before any output changes.
            if (_door != null)
            {
                if (_door.DoorLockedInput.Off)
                {
                    throw new TraceException(_name, "Door must be locked prior to moving up: " + _name);
                }
            }

            // Turns down off before up on, so this call never drives both move outputs together.
            _stackerMoveDownOutput.TurnOff();
            _stackerDirectionClockWiseOutput.TurnOn();
            _stackerMoveUpOutput.TurnOn();
        }

        private void MoveDown()
        {
            new TraceEntry("MoveDown Called", TraceLevel.Info, this.Name);

            if (_door != null)
            {
                if (_door.DoorLockedInput.Off)
                {
                    throw new TraceException(_name, "Door must be locked prior to moving down: " + _name);
                }
            }

            // Same order as MoveUp: the opposite move output goes off first.
            _stackerMoveUpOutput.TurnOff();
            _stackerDirectionClockWiseOutput.TurnOff();
            _stackerMoveDownOutput.TurnOn();
        }

        private void StopMove()
        {
            new TraceEntry("Stop Called", TraceLevel.Info, this.Name);
            // The slow output is left alone, so the chosen speed carries into the next move.
            _stackerMoveUpOutput.TurnOff();
            _stackerMoveDownOutput.TurnOff();
            _stackerDirectionClockWiseOutput.TurnOff();
        }

        #endregion Machine Level Methods

        #region Event Callbacks

        /// <summary>
        /// Ends an up step when the empty input rises.
        /// </summary>
        private void _stackerEmptyInput_NowOn()
        {
            new TraceEntry(_stackerEmptyInput.ToString(), TraceLevel.Info, this.Name);
            StopMove();
            //Unsubscribe handled in Cleanup (peek) method
            SetMRE();
        }

        /// <summary>
        /// Ends a MoveDownNext step when the empty input drops.
        /// </summary>
        private void _stackerEmptyInput_NowOff()
        {
            new TraceEntry(_stackerEmptyInput.ToString(), TraceLevel.Info, this.Name);
            StopMove();
            //Unsubscribe handled in Cleanup (peek) method
            SetMRE();
        }

        /// <summary>
        /// Ends the over-travel step when the over-travel input rises.
        /// </summary>
        private void _stackerOverTravelInput_NowOn()
        {
            new TraceEntry(_stackerOverTravelInput.ToString(), TraceLevel.Info, this.Name);
            StopMove();
            //Unsubscribe handled in Cleanup (peek) method
            SetMRE();
        }

        private void _door_StateMachineCompleteEvent(IEventArgs e)
        {
            // The ternary yields "" on error and "NO" otherwise, so the trace reads "with  Error"
            // or "with NO Error".
            new TraceEntry(string.Format("{0} Completed with {1} Error.  Details: {2}", e.Sender, (e.IsError ? "" : "NO"), e.Description), TraceLevel.Info, this.Name);
            if (e.IsError)
            {
                // Stored in _error for the base class; SetMRE is called whether or not the door
                // failed.
                _error = e.Sender + ": " + e.Description;
            }
            SetMRE();
        }
        #endregion Event Callbacks

        #region Cleanup

        /// <summary>
        /// Removing a handler that was never added leaves a C# event unchanged, so every handler is
        /// removed without tracking which step ran. The MoveToBottom handler is also removed here.
        /// </summary>
        protected override void Cleanup()
        {
            _stackerEmptyInput.NowOn -= new UpdateIOPointState(_stackerEmptyInput_NowOn);
            _stackerEmptyInput.NowOff -= new UpdateIOPointState(_stackerEmptyInput_NowOff);
            _stackerOverTravelInput.NowOn -= new UpdateIOPointState(_stackerOverTravelInput_NowOn);
            if (_door != null)
            {
                _door.StateMachineCompleteEvent -= new EnhancedEventHandler(_door_StateMachineCompleteEvent);
            }
            _stackerOverTravelInput.NowOn -= new UpdateIOPointState(_stackerOverTravelInputFastMoveDown_NowOn);
        }

        #endregion Cleanup

        #region OnError

        protected override void OnError()
        {
            // Only the motion outputs are turned off; the door state and the slow output stay as
            // they were.
            StopMove();
        }
        #endregion OnError
    }
}
