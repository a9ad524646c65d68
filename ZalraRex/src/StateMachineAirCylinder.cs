/*
 * Drives a pneumatic cylinder between its extended and retracted positions. The public
 * ExtendCylinder and RetractCylinder pass a worker to StartSMTask. The worker completes at once if
 * the target position input is already on, raises an error if any safe-to-move input is off, and
 * otherwise runs a one-step state machine that yields a WaitFor. That WaitFor's start delegate
 * subscribes a position handler and drives the solenoid outputs. The handler calls Cleanup, sleeps
 * for the settle time and then calls SetMRE. _name, _timeoutMS and _safetyManager are not declared
 * here and are inherited from StateMachine.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using LogixInterfaceDotNet;
using MetroFramework.Controls;
using MetroFramework.Forms;

namespace ZalraRex
{
    /// <summary>
    /// Pneumatic cylinder with one or two solenoid outputs; completion waits for a position input
    /// and then the settle time.
    /// </summary>
    public class StateMachineAirCylinder : StateMachine
    {
        /// <summary>
        /// ExtendCylinder, StartExtend, the sensorless retract path and Cleanup all read this
        /// input, so every move needs it set.
        /// </summary>
        private InputPoint _extendedInput;
        /// <summary>
        /// May be null; retraction then finishes when the extended input turns off.
        /// </summary>
        private InputPoint _retractedInput;
        /// <summary>
        /// Every input in this list must be on before either direction moves.
        /// </summary>
        private ItemList<InputPoint> _safeToMoveInputList;
        private OutputPoint _extendOutput;
        /// <summary>
        /// Null in the single-output constructors; every use is guarded by a null check.
        /// </summary>
        private OutputPoint _retractOutput;
        /// <summary>
        /// Milliseconds slept on the callback thread after a position input fires and before
        /// completion is signalled.
        /// </summary>
        private int _settleTimeMS;
        /// <summary>
        /// Read only by MoveCylinderBasedOnIntended; setting it does not move anything.
        /// </summary>
        private bool _intendtoExtend;


        /// <summary>
        /// Built once per direction in the constructor and reused for every move. The state machine
        /// yields it, which runs its start delegate.
        /// </summary>
        private WaitFor WaitForExtendDone;
        private WaitFor WaitForRetractDone;
        

        /// <summary>
        /// Single-output form: with no retract output, retraction relies on turning the extend
        /// output off.
        /// </summary>
        public StateMachineAirCylinder(string Name, InputPoint ExtendedInput, InputPoint RetractedInput, OutputPoint ExtendOutput,
            int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
            : this (Name, ExtendedInput, RetractedInput, ExtendOutput, null, ExtendRetractTimeoutMS, MotionSettleTimeMS, SafetyManager)
           

        {
        }

        /// <summary>
        /// The other constructors all chain here, directly or through the overload below, so the
        /// WaitFor objects are always created.
        /// </summary>
        public StateMachineAirCylinder(string Name, InputPoint ExtendedInput, InputPoint RetractedInput,
            OutputPoint ExtendOutput, OutputPoint RetractOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
        {
            _name = Name;
            _extendedInput = ExtendedInput;
            _retractedInput = RetractedInput;
            // Null means no safety interlock; the constructors taking SafeToMoveInputList set it.
            _safeToMoveInputList = null;
            _extendOutput = ExtendOutput;
            _retractOutput = RetractOutput;
            // One timeout value is shared by extend and retract.
            _timeoutMS = ExtendRetractTimeoutMS;
            _settleTimeMS = MotionSettleTimeMS;
            _safetyManager = SafetyManager;
            WaitForExtendDone = new WaitFor(StartExtend);
            WaitForRetractDone = new WaitFor(StartRetract);
        }

        /// <summary>
        /// Chains with a null retract output to the list-taking constructor below, giving the
        /// single-output form with an interlock.
        /// </summary>
        public StateMachineAirCylinder(string Name, InputPoint ExtendedInput, InputPoint RetractedInput, ItemList<InputPoint> SafeToMoveInputList,
            OutputPoint ExtendOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
            : this (Name, ExtendedInput, RetractedInput, SafeToMoveInputList, ExtendOutput, null, ExtendRetractTimeoutMS, MotionSettleTimeMS, SafetyManager)
        {
        }

        /// <summary>
        /// The chained constructor runs first and sets the list to null; this body then replaces it
        /// with the given list.
        /// </summary>
        public StateMachineAirCylinder(string Name, InputPoint ExtendedInput, InputPoint RetractedInput, ItemList<InputPoint> SafeToMoveInputList,
            OutputPoint ExtendOutput, OutputPoint RetractOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
            : this (Name, ExtendedInput, RetractedInput, ExtendOutput, RetractOutput, ExtendRetractTimeoutMS, MotionSettleTimeMS, SafetyManager)
        {
            _safeToMoveInputList = SafeToMoveInputList;
        }

        public OutputPoint ExtendOutput
        {
            get
            {
                return _extendOutput;
            }
        }

        public OutputPoint RetractOutput
        {
            get
            {
                return _retractOutput;
            }
        }

        public InputPoint RetractedInput
        {
            get
            {
                return _retractedInput;
            }
        }

        public ItemList<InputPoint> SafeToMoveInputList
        {
            get
            {
                return _safeToMoveInputList;
            }
        }

        public InputPoint ExtendedInput
        {
            get
            {
                return _extendedInput;
            }
        }

        public int SettleTimeMS
        {
            get
            {
                return _settleTimeMS;
            }
        }

        /// <summary>
        /// The setter only stores the direction; MoveCylinderBasedOnIntended acts on it later.
        /// </summary>
        public bool IntendToExtend
        {
            get { return _intendtoExtend; }
            set
            {
                _intendtoExtend = value;
            }
        }

        #region StateMachine Methods

        /// <summary>
        /// Start delegate for WaitForExtendDone. An exception is caught, traced and passed back
        /// through error rather than thrown. The returned text labels the step; quitBeforeExecute
        /// is left unchanged.
        /// </summary>
        private string StartExtend(ref string error, ref bool quitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Extend Cylinder", TraceLevel.Info, this.Name);

                // Subscribe before energizing so a fast extended edge is not missed.
                _extendedInput.NowOn += new UpdateIOPointState(_extendedInput_NowOn);
                if (_retractOutput != null)
                {
                    // The retract output is released before extend is energized, so the two
                    // solenoids are not driven at the same time.
                    _retractOutput.Off = true;
                }
                if (_extendOutput != null)
                {
                    _extendOutput.On = true;
                }
                new TraceEntry("Extending Cylinder", TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry("Extend Cylinder Error: " + ex.Message, TraceLevel.Info, this.Name);
                error = ex.Message;
            }

            return "Cylinder Extend";
        }

        /// <summary>
        /// Start delegate for WaitForRetractDone. It mirrors StartExtend: subscribe the completion
        /// handler, then drop extend before driving retract.
        /// </summary>
        private string StartRetract(ref string error, ref bool quitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Retract Cylinder", TraceLevel.Info, this.Name);
                if (_retractedInput != null)
                {
                    _retractedInput.NowOn += new UpdateIOPointState(_nowRetracted);
                }
                else
                {
                    // Without a retracted sensor, extended going off is taken as retracted.
                    _extendedInput.NowOff += new UpdateIOPointState(_nowRetracted);
                }
                if (_extendOutput != null)
                { 
                    _extendOutput.On = false;
                }
                if (_retractOutput != null)
                {
                    _retractOutput.On = true;
                }
                new TraceEntry("Retracting Cylinder", TraceLevel.Info, this.Name);
                // With no retracted sensor, extended input already off is taken as retracted
                // once the outputs are driven.
                if (_retractedInput == null && _extendedInput.Off)
                {
                    // Completes on the calling thread. _nowRetracted runs Cleanup, which removes
                    // the NowOff handler added above, so a later off edge cannot signal again.
                    _nowRetracted();
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Retract Cylinder Error: " + ex.Message, TraceLevel.Info, this.Name);
                error = ex.Message;
            }

            return "Cylinder Retract";
        }
        #endregion StateMachine Methods

        #region Delegates

        /// <summary>
        /// Worker run through StartSMTask; data is unused. The position check comes before the
        /// safety check, so a cylinder already extended completes even while a safe input is off.
        /// </summary>
        private void ExtendCylinder(object data)
        {
            // Already extended completes at once with no motion and no settle wait.
            if (_extendedInput.On)
            {
                RaiseCompleteEvent();
                return;
            }

            //Safety Check
            if (_safeToMoveInputList != null)
            {
                // The first off input stops the move before any output is driven. For example,
                // with inputs A on and B off, the error names B.
                foreach (InputPoint input in _safeToMoveInputList)
                {
                    if (input.Off)
                    {
                        RaiseErrorEvent(string.Format("{0} cannot extend because {1} input is not in the safe position", _name, input.Name));
                        return;
                    }
                }
            }
            CallStateMachine(new StateMachineMethod(StateMachineExtendCylinder), true);
        }

        /// <summary>
        /// Same order as ExtendCylinder. Without a retracted sensor it skips the position check and
        /// goes straight to the safety check.
        /// </summary>
        private void RetractCylinder(object data)
        {
            // With no retracted sensor, this early completion check is skipped and the cylinder is
            // always driven.
            if (_retractedInput != null)
            {
                if (_retractedInput.On)
                {
                    RaiseCompleteEvent();
                    return;
                }
            }

            //Safety Check
            if (_safeToMoveInputList != null)
            {
                foreach (InputPoint input in _safeToMoveInputList)
                {
                    if (input.Off)
                    {
                        RaiseErrorEvent(string.Format("{0} cannot retract because {1} input is not in the safe position", _name, input.Name));
                        return;
                    }
                }
            }
            CallStateMachine(new StateMachineMethod(StateMachineRetractCylinder), true);
        }
        #endregion Delegates

        #region StateMachine Methods

        /// <summary>
        /// Single-yield iterator: the trace is written when enumeration starts, and the one yielded
        /// WaitFor holds the whole move.
        /// </summary>
        private IEnumerable<WaitFor> StateMachineRetractCylinder()
        {
            new TraceEntry("Starting Retract State Machine", TraceLevel.Info, this.Name);
            yield return WaitForRetractDone;
        }

        private IEnumerable<WaitFor> StateMachineExtendCylinder()
        {
            new TraceEntry("Starting Extend State Machine", TraceLevel.Info, this.Name);
            yield return WaitForExtendDone;
        }

        #endregion StateMachine Methods

        #region Callbacks

        /// <summary>
        /// Subscribed in StartExtend and fires when the extended input turns on.
        /// </summary>
        protected void _extendedInput_NowOn()
        {
            // Unsubscribes first so input bounce during the settle wait cannot fire again.
            Cleanup();
            new TraceEntry("Cylinder Extended input fired, waiting to settle", TraceLevel.Verbose, this.Name);
            // Blocks the I/O callback thread for the settle time before reporting done.
            Thread.Sleep(_settleTimeMS);
            new TraceEntry("Cylinder Extended", TraceLevel.Info, this.Name);
            SetMRE();
        }

        /// <summary>
        /// Shared completion handler, attached either to the retracted input's NowOn or to the
        /// extended input's NowOff, depending on which sensor exists.
        /// </summary>
        protected void _nowRetracted()
        {
            Cleanup();
            new TraceEntry("Cylinder Retracted input fired, waiting to settle", TraceLevel.Verbose, this.Name);
            Thread.Sleep(_settleTimeMS);
            new TraceEntry("Cylinder Retracted", TraceLevel.Info, this.Name);
            SetMRE();
        }
        #endregion Callbacks

        #region Public Methods

        public void RetractCylinder()
        {
            // The WaitCallback signature takes an object, so this binds to the private
            // RetractCylinder(object) overload, not to this method.
            StartSMTask(new WaitCallback(RetractCylinder));            
        }

        public void ExtendCylinder()
        {
            // Binds to the private ExtendCylinder(object) overload in the same way.
            StartSMTask(new WaitCallback(ExtendCylinder));            
        }

        public void MoveCylinderBasedOnIntended()
        {
            // The direction comes from IntendToExtend, which must be set before this call.
            if (_intendtoExtend)
            {
                ExtendCylinder();
            }
            else
            {
                RetractCylinder();
            }
        }
        #endregion Public Methods

        #region Cleanup

        /// <summary>
        /// Removes both retract handlers, since the one added depends on whether a retracted sensor
        /// exists.
        /// </summary>
        protected override void Cleanup()
        {
            if (_retractedInput != null)
            {
                _retractedInput.NowOn -= new UpdateIOPointState(_nowRetracted);
            }
            if (_extendedInput != null)
            {
                _extendedInput.NowOn -= new UpdateIOPointState(_extendedInput_NowOn);
                // Present because StartRetract attaches _nowRetracted here when there is no
                // retracted sensor.
                _extendedInput.NowOff -= new UpdateIOPointState(_nowRetracted);
            }
        }

        #endregion Cleanup

    }
}
