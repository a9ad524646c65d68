/*
 * Drives a servo slide through four sequenced jobs (power-up, homing, moving to a numbered
 * position and recovering from an alarm) by writing output points and waiting on input edges. A
 * caller picks the job with NextTask and calls Go, which hands the matching starter method to
 * StartSMTask. Each starter clears the safety cancel flag, runs an iterator through
 * CallStateMachine and raises completion only when that call returns true. The iterators yield
 * WaitFor objects whose Start methods set outputs and attach input handlers, and those handlers
 * report the edge back through SetMRE. A target is written as binary bits by SetPosition and read
 * back from the input bits by GetPosition, while _currentPosition and _oldPosition decide whether
 * a move is needed.
 */
#region Using directives

using System;
using LogixInterfaceDotNet;
using System.Collections.Generic;
using System.Threading;

#endregion

namespace ZalraRex
{

    /// <summary>
    /// The slide is commanded through a bank of position outputs plus trigger, home, servo, stop
    /// and reset outputs, and it reports through matching position input bits and status inputs.
    /// </summary>
    public class StateMachineIA : StateMachine, IPreprogrammedActuator
    {
        #region members

        private InputPoint _inputMove;
        private InputPoint _inputPositionEnd;
        /// <summary>
        /// Servo-ready feedback; its rise ends the servo-on wait.
        /// </summary>
        private InputPoint _inputServoOn;
        private InputPoint _inputHomeEnd;
        /// <summary>
        /// Reads on while the drive is healthy. A drop is reported as an alarm condition during the
        /// servo, home and move waits, and a rise ends the alarm-clear wait.
        /// </summary>
        private InputPoint _inputAlarm;
        private OutputPoint _outputServoOn;
        /// <summary>
        /// Raised by Reset and dropped by TurnOnIA.
        /// </summary>
        private OutputPoint _outputReset;
        private OutputPoint _outputTrigger;
        /// <summary>
        /// Dropped by Reset, and set to the TurnOnIA argument.
        /// </summary>
        private OutputPoint _outputStop;
        private OutputPoint _outputHomeTrigger;
        /// <summary>
        /// Optional; the shorter constructor leaves it null, and IO then omits it. No other member
        /// here reads it.
        /// </summary>
        private OutputPoint _outputBrakeRelease;

        /// <summary>
        /// Position feedback bits, least significant first; GetPosition sums them.
        /// </summary>
        private List<InputPoint> _inputPositionList;
        /// <summary>
        /// Position command bits, least significant first; SetPosition writes them and
        /// ClearOutputPositions drops them all.
        /// </summary>
        private List<OutputPoint> _outputPositionList;
        /// <summary>
        /// Kept for the interface only: AddPreProgrammedPositions appends to it and
        /// PreProgrammedPositions returns the same list; no move reads it.
        /// </summary>
        private List<int> _preprogrammedPositions;

        /// <summary>
        /// Job run by Go. It stays unchanged across calls until NextTask sets it, so calling Go
        /// again reruns the last job.
        /// </summary>
        private Tasks _currentTask = Tasks.Init;

        /// <summary>
        /// Target last commanded: set by SetPosition, forced to 0 by HomeTriggerOn.
        /// </summary>
        private int _currentPosition;
        /// <summary>
        /// Where the slide was last left, recorded by ClearOutputPositions or read from the inputs
        /// by GetCurrentPosition. When it equals _currentPosition, MoveToPosition has nothing to
        /// do.
        /// </summary>
        private int _oldPosition;

        /// <summary>
        /// Each wraps one Start method below; the iterators yield them to pause until the matching
        /// input edge.
        /// </summary>
        private WaitFor WaitForMoveSlide, 
                        WaitForServoOn, 
                        WaitForHomeComplete,
                        WaitForAlarmCleared;
        #endregion

        #region enums
        public enum Tasks : int
        {
            Init,
            MoveHome,
            MoveToPosition,
            Reset
        }
        #endregion

        #region ctor
        /// <summary>
        /// Stores the points and builds the four waits. The lists are kept by reference, not
        /// copied, so later changes by the caller show through.
        /// </summary>
        public StateMachineIA(string Name, int TimeoutMS, SafetySystem SafetySystem, 
                              List<InputPoint> InputPositionList,InputPoint InputMove,
                              InputPoint InputPositionEnd, InputPoint InputServoOn,
                              InputPoint InputHomeEnd, InputPoint InputAlarm,
                              List<OutputPoint> OutputPositionList, OutputPoint OutputServoOn,
                              OutputPoint OutputReset, OutputPoint OutputTrigger,
                              OutputPoint OutputStop, OutputPoint OutputHomeTrigger, 
                              List<int> PreprogrammedPositions,
                              OutputPoint OutputBrakeRelease
                              )
        {

            _name = Name;
            _timeoutMS = TimeoutMS;
            _outputPositionList = OutputPositionList;
            _inputPositionList = InputPositionList;
            _preprogrammedPositions = PreprogrammedPositions;
            _safetyManager = SafetySystem;
            //Wait For declarations
            WaitForMoveSlide = new WaitFor(StartMoveSlide);
            WaitForServoOn = new WaitFor(StartServoOn);
            WaitForHomeComplete = new WaitFor(StartHomeComplete);
            WaitForAlarmCleared = new WaitFor(StartAlarmClear);
            //Inputs
            _inputAlarm = InputAlarm;
            _inputMove = InputMove;
            _inputPositionEnd = InputPositionEnd;
            _inputServoOn = InputServoOn;
            _inputHomeEnd = InputHomeEnd;
            //Outputs
            _outputHomeTrigger = OutputHomeTrigger;
            _outputReset = OutputReset;
            _outputServoOn = OutputServoOn;
            _outputStop = OutputStop;
            _outputTrigger = OutputTrigger;
            _outputBrakeRelease = OutputBrakeRelease;
        }

        /// <summary>
        /// Same as above with no brake-release output, which then stays null.
        /// </summary>
        public StateMachineIA(string Name, int TimeoutMS, SafetySystem SafetySystem,
                              List<InputPoint> InputPositionList,InputPoint InputMove,
                              InputPoint InputPositionEnd, InputPoint InputServoOn,
                              InputPoint InputHomeEnd, InputPoint InputAlarm,
                              List<OutputPoint> OutputPositionList, OutputPoint OutputServoOn,
                              OutputPoint OutputReset, OutputPoint OutputTrigger,
                              OutputPoint OutputStop, OutputPoint OutputHomeTrigger, 
                              List<int> PreprogrammedPositions
                             ):this
                            (Name,TimeoutMS, SafetySystem, 
                             InputPositionList, InputMove,
                             InputPositionEnd, InputServoOn,InputHomeEnd, InputAlarm,
                             OutputPositionList, OutputServoOn, OutputReset,
                             OutputTrigger, OutputStop, OutputHomeTrigger, PreprogrammedPositions,null)
        {}
        #endregion

        #region public methods

        /// <summary>
        /// Writes Position onto the command bits in binary, least significant first, by repeated
        /// division by two. Example: 5 gives bit0 on (5 % 2 = 1); bitLeft 2 then gives bit1 off;
        /// bitLeft 1 gives bit2 on, and the loop stops. Bits above the highest one written keep
        /// their previous state, so they rely on ClearOutputPositions having dropped them after the
        /// last move. An empty list, or a value needing more bits than the list holds, throws
        /// IndexOutOfRangeException.
        /// </summary>
        public void SetPosition(int Position)
        {
            int bitIndex = 1;
            int div = 2;

            OutputPoint[] outarr = _outputPositionList.ToArray();
            int bitLeft = Position / div;
            outarr[0].State = Convert.ToBoolean(Position % div);

            while (bitLeft != 0)
            {
                outarr[bitIndex].State = Convert.ToBoolean(bitLeft % div);
                bitLeft = bitLeft / div;
                bitIndex++;
            }
            // Recorded as the commanded target. MoveToPosition compares it with _oldPosition, and
            // AreInputPositionBitsSet compares it with the feedback.
            _currentPosition = Position;
        }

        #region LogixBase
        /// <summary>
        /// Dispatches on _currentTask; each branch only starts the job through StartSMTask and
        /// returns.
        /// </summary>
        public override void Go()
        {
            new TraceEntry("Running Task: " + _currentTask.ToString(), System.Diagnostics.TraceLevel.Info, this.Name);
            switch (_currentTask)
            {
                case Tasks.Init:
                    Init();
                    break;
                case Tasks.MoveHome:
                    MoveHome();
                    break;
                case Tasks.MoveToPosition:
                    MoveToPosition();
                    break;
                case Tasks.Reset:
                    ResetFromAlarm();
                    break;
                default:
                    break;
            }
        }

        #endregion
        #region preprogrammed actuator implortation
        /// <summary>
        /// The four entry points below each start one starter method through StartSMTask, and they
        /// can be called directly without NextTask and Go.
        /// </summary>
        public void Init()
        {
            StartSMTask(new System.Threading.WaitCallback(InitStarterThread));
        }

        public void MoveHome()
        {
            StartSMTask(new System.Threading.WaitCallback(MoveHomeStarterThread));
        }

        public void MoveToPosition()
        {
            StartSMTask(new System.Threading.WaitCallback(MoveToPositionStarterThread));
        }

        public void ResetFromAlarm()
        {
            StartSMTask(new System.Threading.WaitCallback(ResetStarterThread));
        }
        #endregion
        #endregion

        #region private methods

        /// <summary>
        /// Clears the safety cancel flag before the sequence, then raises completion only when
        /// CallStateMachine returns true; on false it returns without raising anything. The three
        /// starters below follow the same pattern with a different iterator.
        /// </summary>
        private void ResetStarterThread(object data)
        {
            _safetyManager.Cancel = false;

            if (!CallStateMachine(new StateMachineMethod(StateMachineResetFromAlarm), false))
            {
                return;
            }
            RaiseCompleteEvent();
        }



        private void InitStarterThread(object data)
        {
            _safetyManager.Cancel = false;

            if (!CallStateMachine(new StateMachineMethod(StateMachineInit), false))
            {
                return;
            }
            RaiseCompleteEvent();
        }

        private void MoveToPositionStarterThread(object data)
        {
            _safetyManager.Cancel = false;

            if (!CallStateMachine(new StateMachineMethod(StateMachineMoveToPosition), false))
            {
                return;
            }
            RaiseCompleteEvent();
        }

        private void MoveHomeStarterThread(object data)
        {
            _safetyManager.Cancel = false;

            if (!CallStateMachine(new StateMachineMethod(StateMachineMoveHome), false))
            {
                return;
            }
            RaiseCompleteEvent();
        }

        #region WaitFor Methods

        /// <summary>
        /// Makes the rise of the alarm input the end of the wait. Returns the wait's label;
        /// exceptions are traced and copied into error rather than thrown.
        /// </summary>
        private string StartAlarmClear(ref string error, ref bool QuitBeforeExecute) 
        {
            try
            {
                new TraceEntry("Starting Alarm Clear", System.Diagnostics.TraceLevel.Info, this.Name);


                _inputAlarm.NowOn += new UpdateIOPointState(_inputAlarm_NowOn);

                // If the alarm input already reports on, no edge will come, so the wait is skipped.
                if (_inputAlarm.On)
                {
                    QuitBeforeExecute = true;
                }



            }
            catch (Exception err)
            {
                new TraceEntry("Alarm Clear: " + err.Message, System.Diagnostics.TraceLevel.Error, this.Name);
                error = err.Message;
            }
            return "Alarm Clear";
        }

        /// <summary>
        /// Ends the wait on either the home-end rise or an alarm drop. Only the alarm handler sets
        /// _error, so _error tells the two outcomes apart.
        /// </summary>
        private string StartHomeComplete(ref string error, ref bool QuitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Home Complete", System.Diagnostics.TraceLevel.Info, this.Name);

                _inputAlarm.NowOff += new UpdateIOPointState(_inputAlarm_NowOff);


                _inputHomeEnd.NowOn += new UpdateIOPointState(_inputHomeEnd_NowOn);
            }
            catch (Exception err)
            {
                new TraceEntry("Home Complete: " + err.Message, System.Diagnostics.TraceLevel.Error, this.Name);
                error = err.Message;
            }
            return "Home Complete";
        }

        /// <summary>
        /// The alarm handler is attached before the early exit, so it stays attached even when the
        /// servo already reads on and the wait is skipped.
        /// </summary>
        private string StartServoOn(ref string error, ref bool QuitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Servo On", System.Diagnostics.TraceLevel.Info, this.Name);

                _inputAlarm.NowOff += new UpdateIOPointState(_inputAlarm_NowOff);

                if (_inputServoOn.On)
                {
                    new TraceEntry("Servo is already on!", System.Diagnostics.TraceLevel.Info, this.Name);
                    QuitBeforeExecute = true;
                    return "Servo On";
                }

                _inputServoOn.NowOn += new UpdateIOPointState(_inputServoOn_NowOn);

            }
            catch (Exception err)
            {
                new TraceEntry("Servo On: " + err.Message, System.Diagnostics.TraceLevel.Error, this.Name);
                error = err.Message;
            }
            return "Servo On";
        }

        /// <summary>
        /// Order matters here. The position-end drop handler, which lowers the trigger, is attached
        /// before the trigger is raised, so the drop that follows the trigger finds it in place.
        /// The rise handler is attached afterwards; it checks the reached position and ends the
        /// wait.
        /// </summary>
        private string StartMoveSlide(ref string error, ref bool QuitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Move Slide", System.Diagnostics.TraceLevel.Info, this.Name);

                _inputAlarm.NowOff += new UpdateIOPointState(_inputAlarm_NowOff);

                _inputPositionEnd.NowOff += new UpdateIOPointState(_inputPositionEnd_NowOff);

                TriggerOn(true);

                _inputPositionEnd.NowOn += new UpdateIOPointState(_inputPositionEnd_NowOn);
            }
            catch (Exception err)
            {
                new TraceEntry("Move Slide: " + err.Message, System.Diagnostics.TraceLevel.Error, this.Name);
                error = err.Message;
            }
            return "Move Slide";
        }

        #endregion
        #region State Machine methods

        /// <summary>
        /// Drops stop and raises reset, then waits for the alarm input to come back on. It then
        /// re-powers the servo with reset dropped and waits for servo-on feedback.
        /// </summary>
        private IEnumerable<WaitFor> StateMachineResetFromAlarm()
        {
            new TraceEntry("Starting Reset From Alarm", System.Diagnostics.TraceLevel.Info, this.Name);

            Reset();

            yield return WaitForAlarmCleared;

            TurnOnIA(true);

            yield return WaitForServoOn;

        }

        /// <summary>
        /// Powers the servo and waits for feedback, then stores the position read from the inputs
        /// as _oldPosition so the first MoveToPosition compares against the real slide position.
        /// </summary>
        private IEnumerable<WaitFor> StateMachineInit()
        {
            new TraceEntry("Starting Init State Machine", System.Diagnostics.TraceLevel.Info, this.Name);

            TurnOnIA(true);

            yield return WaitForServoOn;

            GetCurrentPosition();
        }

        /// <summary>
        /// Moves the IA back to its home position - home switch is grabbed.
        /// </summary>
        /// <returns>IEnumerable<WaitFor></returns>
        private IEnumerable<WaitFor> StateMachineMoveHome()
        {
            new TraceEntry("Starting Move Home", System.Diagnostics.TraceLevel.Info, this.Name);



            HomeTriggerOn(true);

            yield return WaitForHomeComplete;

            // HomeTriggerOn has set _currentPosition to 0, so ClearOutputPositions records 0 as
            // _oldPosition and a later move to 0 is skipped.
            HomeTriggerOn(false);

            ClearOutputPositions();
        }

        /// <summary>
        /// Moves the IA to a preprogrammed location in the parts handler
        /// </summary>
        /// <returns>IEnumerable<WaitFor></returns>
        private IEnumerable<WaitFor> StateMachineMoveToPosition()
        {
            new TraceEntry("Starting Move to Position", System.Diagnostics.TraceLevel.Info, this.Name);

            // No move is made when the target equals where the slide was left, but the command
            // bits are still dropped. Example: with _oldPosition 3, SetPosition(3) ends here
            // without raising the trigger.
            if (_currentPosition == _oldPosition)
            {
                ClearOutputPositions();
                yield break;
            }

            // Rejects a nonzero target whose bits are all off. The message is left in _error and
            // the iterator ends without waiting.
            if (!IsPositionSet())
            {
                _error = "IA Position is not set!";
                yield break;
            }

            yield return WaitForMoveSlide;

            // Drops the command bits and records the target as the new _oldPosition.
            ClearOutputPositions();
        }
        #endregion

        private void GetCurrentPosition()
        {
            _oldPosition = GetPosition();
        }
        /// <summary>
        /// Used by the move to position method - checks to make sure the IA position has been set prior to moving
        /// </summary>
        /// <returns>bool</returns>
        private bool IsPositionSet()
        {
            foreach (OutputPoint op in _outputPositionList)
            {
                if (op.State)
                {
                    return true;
                }
            }
            // Position 0 sets no bits, so it counts as set on its own. For example, SetPosition(0)
            // turns bit0 off and writes nothing else.
            if (_currentPosition == 0)
                return true;

            return false;
        }

        /// <summary>
        /// Cleans up the output position states
        /// </summary>
        private void ClearOutputPositions()
        {
            foreach (OutputPoint op in _outputPositionList)
            {
                op.State = false;
            }
            _oldPosition = _currentPosition;
        }

        /// <summary>
        /// Fires the reset/clear alarm outputs
        /// </summary>
        private void Reset()
        {
            _outputStop.Off = true;
            _outputReset.On = true;
        }

        private void HomeTriggerOn(bool On)
        {
            _outputHomeTrigger.State = On;
            // Zeroed for both true and false, so home counts as position 0.
            _currentPosition = 0;
        }

        private void TriggerOn(bool On)
        {
            _outputTrigger.State = On;
        }

        /// <summary>
        /// Used when starting the application, puts the IA in a ready state for running
        /// </summary>
        /// <param name="On"></param>
        private void TurnOnIA(bool On)
        {
            // Reset is dropped first. The servo-on and stop outputs both follow On, so
            // TurnOnIA(true) raises the stop output that Reset lowers.
            _outputReset.Off = true;
            _outputServoOn.State = On;
            _outputStop.State = On;
        }

        /// <summary>
        /// True when the feedback bits decode to the commanded target. Example: target 5 needs
        /// inputs 0 and 2 on, input 1 off and no higher input on.
        /// </summary>
        private bool AreInputPositionBitsSet()
        {
            return (_currentPosition == GetPosition()) ? true : false;
        }
        #endregion

        #region IO Events

        /// <summary>
        /// A drop of position end after the trigger lowers the trigger. This handler does not call
        /// SetMRE, so the wait continues until position end rises.
        /// </summary>
        private void _inputPositionEnd_NowOff()
        {

            new TraceEntry("Position Complete Off", System.Diagnostics.TraceLevel.Info, this.Name);

            TriggerOn(false);

        }

        /// <summary>
        /// A mismatch between feedback and target is recorded in _error, but the wait is still
        /// ended.
        /// </summary>
        private void _inputPositionEnd_NowOn()
        {
            new TraceEntry("Position Complete On", System.Diagnostics.TraceLevel.Info, this.Name);

            if (!AreInputPositionBitsSet())
            {
                _error = "The IA did not reach the programmed position!\n" +
                    "Programmed Position: " + _currentPosition.ToString();
            }
            SetMRE();
        }

        private void _inputServoOn_NowOn()
        {
            new TraceEntry("Servo On", System.Diagnostics.TraceLevel.Info, this.Name);
            SetMRE();
        }

        /// <summary>
        /// A drop of the alarm input ends whichever wait attached this handler, with _error set.
        /// </summary>
        private void _inputAlarm_NowOff()
        {
            new TraceEntry("Alarm Condition!", System.Diagnostics.TraceLevel.Error, this.Name);
            _error = "Alarm Condition!";
            SetMRE();
        }

        private void _inputHomeEnd_NowOn()
        {
            new TraceEntry("Home Complete", System.Diagnostics.TraceLevel.Info, this.Name);
            SetMRE();
        }

        private void _inputAlarm_NowOn()
        {
            new TraceEntry("Alarm On", System.Diagnostics.TraceLevel.Info, this.Name);
            SetMRE();
        }
        #endregion

        #region Cleanup

        /// <summary>
        /// Detaches one subscription of each handler; the Start methods attach them anew on every
        /// wait.
        /// </summary>
        protected override void Cleanup()
        {
            _inputHomeEnd.NowOn -= new UpdateIOPointState(_inputHomeEnd_NowOn);
            _inputAlarm.NowOn -= new UpdateIOPointState(_inputAlarm_NowOn);
            _inputServoOn.NowOn -= new UpdateIOPointState(_inputServoOn_NowOn);
            _inputPositionEnd.NowOn -= new UpdateIOPointState(_inputPositionEnd_NowOn);
            _inputPositionEnd.NowOff -= new UpdateIOPointState(_inputPositionEnd_NowOff);
            _inputAlarm.NowOff -= new UpdateIOPointState(_inputAlarm_NowOff);
        }

        #endregion
        #region public properties
        /// <summary>
        /// Write-only; the new job runs on the next Go call.
        /// </summary>
        public Tasks NextTask
        {
            set { _currentTask = value; }
        }

        /// <summary>
        /// Reports the selected job's name, not its progress.
        /// </summary>
        public override string CurrentStatus()
        {
            return _currentTask.ToString();
        }

        /// <summary>
        /// Drops both triggers and the position outputs so no motion command stays active after a
        /// fault; the old position is then the one the slide reports.
        /// </summary>
        protected override void OnError()
        {
            _outputHomeTrigger.State = false;
            _outputTrigger.State = false;
            ClearOutputPositions();
            GetCurrentPosition();
        }

        #endregion
        #region Interface methods
        public void AddPreProgrammedPositions(int Position)
        {
            _preprogrammedPositions.Add(Position);
        }

        /// <summary>
        /// Returns the stored list itself, so callers' changes affect this instance.
        /// </summary>
        public List<int> PreProgrammedPositions
        {
            get { return _preprogrammedPositions; }
        }

        /// <summary>
        /// Builds a fresh collection on each call. It lists the position outputs, then the servo,
        /// stop, trigger and home outputs, the brake release only when present, then the position
        /// inputs and the servo, move, home-end and position-end inputs. The alarm input and reset
        /// output are not listed.
        /// </summary>
        public IOPoints IO
        {
            get
            {
                IOPoints currentPoints = new IOPoints();
                foreach (OutputPoint op in _outputPositionList)
                {
                    currentPoints.OutputPoints.Add(op);
                }
                currentPoints.OutputPoints.Add(_outputServoOn);
                currentPoints.OutputPoints.Add(_outputStop);
                currentPoints.OutputPoints.Add(_outputTrigger);
                currentPoints.OutputPoints.Add(_outputHomeTrigger);

                if (_outputBrakeRelease != null)
                {
                    currentPoints.OutputPoints.Add(_outputBrakeRelease);
                }

                foreach (InputPoint ip in _inputPositionList)
                {
                    currentPoints.InputPoints.Add(ip);
                }

                currentPoints.InputPoints.Add(_inputServoOn);
                currentPoints.InputPoints.Add(_inputMove);
                currentPoints.InputPoints.Add(_inputHomeEnd);
                currentPoints.InputPoints.Add(_inputPositionEnd);

                return currentPoints;
            }
        }

        /// <summary>
        /// Decodes the feedback bits, least significant first, by adding 2^index for each input
        /// that is on. Example: inputs 0 and 2 on give 1 + 4 = 5. An empty list gives 0.
        /// </summary>
        public int GetPosition()
        {
            int theBits = 0;
            InputPoint[] inpArr = _inputPositionList.ToArray();
            for (int Position = 0; Position < inpArr.Length; Position++)
            {
                if (inpArr[Position].State)
                {
                    theBits += (int)Math.Pow(2, Convert.ToDouble(Position));
                }
            }
            return theBits;
        }
        #endregion
    }
}
