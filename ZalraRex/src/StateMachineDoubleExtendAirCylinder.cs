/*
 * Drives an air cylinder that has two extended-position sensors, with ActiveExtendInput choosing
 * whether the first, the second or either one marks an extend as done. The public ExtendCylinder
 * and RetractCylinder start a task through StartSMTask. The task body may raise a complete event
 * when a sensor shows the cylinder already in place, or an error event when a safe-to-move input
 * is off; otherwise it calls CallStateMachine with an iterator that yields a WaitFor built on
 * StartExtend or StartRetract. Those start methods subscribe to the relevant sensor event and set
 * the outputs. When the sensor fires, the handler runs Cleanup to detach every sensor
 * subscription, sleeps for the settle time and calls SetMRE.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Timers;

namespace ZalraRex
{
    /// <summary>
    /// Use when a physical air cylinder has two extend instead of just extend/retract.
    /// </summary>
    public class StateMachineDoubleExtendAirCylinder : StateMachine
    {
        private InputPoint _extendedInputOne;
        private InputPoint _extendedInputTwo;
        /// <summary>
        /// Which extended sensor ends an extend; defaults to Second. For retracts without a
        /// retracted sensor, it also selects the sensor watched for going off.
        /// </summary>
        private TargetExtendInput _targetExtendInput;
        private InputPoint _retractedInput;
        /// <summary>
        /// Inputs that must all be on before either move starts; null skips the check.
        /// </summary>
        private ItemList<InputPoint> _safeToMoveInputList;

        private OutputPoint _extendOutput;
        /// <summary>
        /// Null when the cylinder is built through a constructor without a retract output. Extend
        /// and retract then only switch the extend output.
        /// </summary>
        private OutputPoint _retractOutput;

        /// <summary>
        /// Milliseconds the sensor handler sleeps after a position sensor fires, before calling
        /// SetMRE.
        /// </summary>
        private int _settleTimeMS;

        /// <summary>
        /// Read only by MoveCylinderBasedOnIntended to pick the direction.
        /// </summary>
        private bool _intendtoExtend;
        


        private WaitFor WaitForExtendDone;
        private WaitFor WaitForRetractDone;



        /// <summary>
        /// Overloads without a safe-to-move list pass null for it, and overloads without a retract
        /// output pass null for that. All of them end in the full constructor below.
        /// </summary>
        public StateMachineDoubleExtendAirCylinder(string Name, InputPoint ExtendedInputOne, InputPoint ExtendedInputTwo, InputPoint RetractedInput,
                                    OutputPoint ExtendOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
            : this(Name, ExtendedInputOne, ExtendedInputTwo, RetractedInput, ExtendOutput, null, ExtendRetractTimeoutMS, MotionSettleTimeMS, SafetyManager)
        {
        }

        public StateMachineDoubleExtendAirCylinder(string Name, InputPoint ExtendedInputOne, InputPoint ExtendedInputTwo, InputPoint RetractedInput,
                                    OutputPoint ExtendOutput, OutputPoint RetractOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
            : this(Name, ExtendedInputOne, ExtendedInputTwo, RetractedInput, null, ExtendOutput, RetractOutput, ExtendRetractTimeoutMS, MotionSettleTimeMS, SafetyManager)
        {
        }

        public StateMachineDoubleExtendAirCylinder(string Name, InputPoint ExtendedInputOne, InputPoint ExtendedInputTwo, InputPoint RetractedInput,
                                    ItemList<InputPoint> SafeToMoveInputList, OutputPoint ExtendOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
            :this(Name, ExtendedInputOne, ExtendedInputTwo, RetractedInput, SafeToMoveInputList, ExtendOutput, null, ExtendRetractTimeoutMS, MotionSettleTimeMS, SafetyManager)
        {

        }

        /// <summary>
        /// The WaitFor objects are created once here and reused by every extend and retract. A new
        /// instance starts with TargetExtendInput.Second.
        /// </summary>
        public StateMachineDoubleExtendAirCylinder(string Name, InputPoint ExtendedInputOne, InputPoint ExtendedInputTwo, InputPoint RetractedInput,
                            ItemList<InputPoint> SafeToMoveInputList, OutputPoint ExtendOutput, OutputPoint RetractOutput, int ExtendRetractTimeoutMS, int MotionSettleTimeMS, SafetySystem SafetyManager)
        {
            _name = Name;
            _extendedInputOne = ExtendedInputOne;
            _extendedInputTwo = ExtendedInputTwo;
            _retractedInput = RetractedInput;
            _safeToMoveInputList = SafeToMoveInputList;
            _extendOutput = ExtendOutput;
            _retractOutput = RetractOutput;
            _timeoutMS = ExtendRetractTimeoutMS;
            _settleTimeMS = MotionSettleTimeMS;
            _safetyManager = SafetyManager;
            WaitForExtendDone = new WaitFor(StartExtend);
            WaitForRetractDone = new WaitFor(StartRetract);
            _targetExtendInput = TargetExtendInput.Second;
        }

        #region Properties

        public OutputPoint ExtendOutput
        {
            get { return _extendOutput; }
        }

        public OutputPoint RetractOutput
        {
            get { return _retractOutput; }
        }

        public InputPoint RetractedInput
        {
            get { return _retractedInput; }
        }

        public ItemList<InputPoint> SafeToMoveInputList
        {
            get { return _safeToMoveInputList; }
        }

        public InputPoint ExtendedInputOne
        {
            get { return _extendedInputOne; }
        }

        public InputPoint ExtendedInputTwo
        {
            get { return _extendedInputTwo; }
        }

        public int SettleTimeMS
        {
            get { return _settleTimeMS; }
        }
        
        public bool IntendToExtend
        {
            get { return _intendtoExtend; }
            set { _intendtoExtend = value; }
        }

        /// <summary>
        /// Read when a move starts, by the task body and by StartExtend or StartRetract, so a
        /// change takes effect on the next move.
        /// </summary>
        public TargetExtendInput ActiveExtendInput
        {
            set { _targetExtendInput = value; }
            get { return _targetExtendInput; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Attaches the handler for the target sensor going on, then drives the outputs: the
        /// retract output is set off if present, and the extend output on if present. Errors are
        /// traced and copied into error; the returned text is the same either way.
        /// </summary>
        private string StartExtend(ref string error, ref bool quitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Extend Cylinder", System.Diagnostics.TraceLevel.Info, Name);

                switch(_targetExtendInput)
                {
                    case TargetExtendInput.First:
                        _extendedInputOne.NowOn += new UpdateIOPointState(_extendedInputOne_NowOn);                                                                            
                        break;
                    case TargetExtendInput.Second:
                        _extendedInputTwo.NowOn += new UpdateIOPointState(_extendedInputTwo_NowOn);    
                        break;
                    case TargetExtendInput.Either:
                        _extendedInputOne.NowOn += new UpdateIOPointState(_extendedInputOne_NowOn);
                        _extendedInputTwo.NowOn += new UpdateIOPointState(_extendedInputTwo_NowOn);    
                        break;
                }



                if (_retractOutput != null)
                //if there's an actual retract output and
                {
                    _retractOutput.Off = true; //turn it off
                }
                if (_extendOutput != null)
                {
                    _extendOutput.On = true;
                }


                new TraceEntry("Extending Cylinder", System.Diagnostics.TraceLevel.Info, Name);
            }
            catch (Exception Ex)
            {

                new TraceEntry("Extend Cylinder Error: " + Ex.Message, System.Diagnostics.TraceLevel.Info, Name);
                error = Ex.Message;

            }

            return "Cylinder Extend";
        }

        private string StartRetract(ref string error, ref bool quitBeforeExecute)
        {
            try
            {
                new TraceEntry("Starting Retract Cylinder", System.Diagnostics.TraceLevel.Info, Name);
                
                bool alreadyRetracted = false;
                if (_retractedInput != null)
                {
                    _retractedInput.NowOn += new UpdateIOPointState(_nowRetracted);
                }
                else
                {
                    // Without a retracted sensor, the cylinder counts as already retracted when
                    // the watched sensor is off: input two for Second, input one for First or
                    // Either. In that case the handler is called directly below, so completion
                    // does not wait for a NowOff transition.
                    alreadyRetracted = (_targetExtendInput == TargetExtendInput.Second) ? _extendedInputTwo.Off : _extendedInputOne.Off;
                    switch(_targetExtendInput)
                    {
                        case TargetExtendInput.First:
                            _extendedInputOne.NowOff += new UpdateIOPointState(_nowRetracted);
                            break;
                        case TargetExtendInput.Second:
                            _extendedInputTwo.NowOff += new UpdateIOPointState(_nowRetracted);
                            break;
                        // For Either, only input one is watched for going off.
                        case TargetExtendInput.Either:
                            _extendedInputOne.NowOff += new UpdateIOPointState(_nowRetracted);
                            break;
                    }
                }

                // The extend output is switched off before the retract output is switched on; with
                // no retract output, this is the only output change.
                if (_extendOutput != null)
                {
                    _extendOutput.On = false;
                }
                if (_retractOutput != null) 
                { 
                    _retractOutput.On = true; 
                }

                new TraceEntry("Retracting Cylinder", System.Diagnostics.TraceLevel.Info, Name);
                // _nowRetracted runs on this thread here, including its settle sleep, before
                // StartRetract returns.
                if (alreadyRetracted)
                {
                    _nowRetracted();
                }
            }
            catch (Exception Ex)
            {

                new TraceEntry("Retract Cylinder Error: " + Ex.Message, System.Diagnostics.TraceLevel.Info, Name);
                error = Ex.Message;

            }

            return "Cylinder Retract";
        }

        /// <summary>
        /// Task body for an extend. With target Either, the cylinder already counts as extended if
        /// either sensor is on, which raises the complete event without touching the outputs.
        /// Otherwise each safe-to-move input must be on; the first one found off raises an error
        /// event naming it, and nothing moves.
        /// </summary>
        protected virtual void ExtendCylinder(object data)
        {
            bool quitFlag = false;
            switch(_targetExtendInput)
            {
                case TargetExtendInput.First:
                    quitFlag = _extendedInputOne.On;
                    break;
                case TargetExtendInput.Second:
                    quitFlag = _extendedInputTwo.On;
                    break;
                case TargetExtendInput.Either:
                    quitFlag = (_extendedInputOne.On || _extendedInputTwo.On);
                    break;
            }

            if (quitFlag)
            // if the already extended
            {
                RaiseCompleteEvent();  //Then there's nothing to do, the whole movement is complete so just move along
                return;
            }
            else
            {
                if (_safeToMoveInputList != null)
                //if there are safety inputs to be checked
                {
                    foreach (InputPoint safetyInput in _safeToMoveInputList)
                    //for each safety input
                    {
                        //note: "On" is safe, "Off" is unsafe
                        if (safetyInput.Off)
                        //if the safety input is off
                        {
                            RaiseErrorEvent(string.Format("{0} cannot extend because {1} input is not in the safe position", _name, safetyInput.Name));
                            return;
                        }
                    }
                }
                CallStateMachine(new StateMachineMethod(StateMachineExtendCylinder), true);
            }
        }

        /// <summary>
        /// Task body for a retract. The early complete applies only when a retracted sensor exists
        /// and is on; without one, the already-retracted check happens in StartRetract. The
        /// safe-to-move inputs are checked the same way as for an extend.
        /// </summary>
        protected virtual void RetractCylinder(object data)
        {
            if (_retractedInput != null)
            {
                if (_retractedInput.On)
                //if the retracted input is on, the cylinder is already retracted 
                {
                    RaiseCompleteEvent(); //Then there's nothing to do, the whole movement is complete so just move along
                    return;
                }
            }
            if (_safeToMoveInputList != null)
            //if there are safety inputs to be checked
            {
                foreach (InputPoint safetyInput in _safeToMoveInputList)
                //for each safety input
                {
                    //note: "On" is safe, "Off" is unsafe
                    if (safetyInput.Off)
                    //if the safety input is off
                    {
                        RaiseErrorEvent(string.Format("{0} cannot retract because {1} input is not in the safe position", _name, safetyInput.Name));
                        return;
                    }
                }
            }

            CallStateMachine(new StateMachineMethod(StateMachineRetractCylinder), true);
        }

        //Retract state machine control
        private IEnumerable<WaitFor> StateMachineRetractCylinder()
        {
            new TraceEntry("Starting Retract State Machine", System.Diagnostics.TraceLevel.Info, Name);

            yield return WaitForRetractDone; //waits until the retracted fires
        }
        //Extend state machine control
        private IEnumerable<WaitFor> StateMachineExtendCylinder()
        {
            new TraceEntry("Starting Extend State Machine", System.Diagnostics.TraceLevel.Info, Name);

            yield return WaitForExtendDone;//waits until the extended fires
        }
                
        /// <summary>
        /// Runs on the thread that raises the sensor event. Cleanup comes first so that further
        /// sensor transitions during the settle sleep do not call a handler again. The sleep then
        /// blocks that thread for _settleTimeMS before SetMRE.
        /// </summary>
        protected void _extendedInputOne_NowOn()
        {
            Cleanup();
            new TraceEntry("Cylinder Extended input 1 fired, waiting to settle", System.Diagnostics.TraceLevel.Verbose, Name);
            Thread.Sleep(_settleTimeMS);
            new TraceEntry("Cylinder Extended (due to input 1)", System.Diagnostics.TraceLevel.Info, Name);
            SetMRE();
        }

        protected void _extendedInputTwo_NowOn()
        {
            Cleanup();
            new TraceEntry("Cylinder Extended input 2 fired, waiting to settle", System.Diagnostics.TraceLevel.Verbose, Name);
            Thread.Sleep(_settleTimeMS);
            new TraceEntry("Cylinder Extended (due to input 2)", System.Diagnostics.TraceLevel.Info, Name); 
            SetMRE();
        }

        /// <summary>
        /// Shared by the retracted sensor going on and by an extended sensor going off.
        /// StartRetract also calls it directly when the cylinder is already retracted.
        /// </summary>
        protected void _nowRetracted()
        {
            Cleanup();
            new TraceEntry("Cylinder Retracted input fired, waiting to settle", System.Diagnostics.TraceLevel.Verbose, Name);
            Thread.Sleep(_settleTimeMS);
            new TraceEntry("Cylinder Retracted", System.Diagnostics.TraceLevel.Info, Name);
            SetMRE();
        }

        /// <summary>
        /// Starts the retract on a task through StartSMTask. The WaitCallback resolves to the
        /// protected RetractCylinder(object) overload, which is the task body.
        /// </summary>
        public void RetractCylinder()
        {
            StartSMTask(new WaitCallback(RetractCylinder));
        }
        public void ExtendCylinder()
        {
            StartSMTask(new WaitCallback(ExtendCylinder));
        }

        /// <summary>
        /// Extends when IntendToExtend is true and retracts otherwise; both go through the same
        /// task start as the public methods.
        /// </summary>
        public void MoveCylinderBasedOnIntended()
        {
            if (_intendtoExtend)
            //if the extend bit is "on"
            {
                ExtendCylinder(); //extend the cylinder
            }
            else
            {
                RetractCylinder(); //otherwise retract it
            }
        }

        /// <summary>
        /// Removes every handler this class can attach, whichever direction and target were used,
        /// so one call undoes any StartExtend or StartRetract. Removal matches delegates by target
        /// and method, so the fresh delegate instances here remove the ones added earlier.
        /// </summary>
        protected override void Cleanup()
        {
            if (_retractedInput != null)
            {
                _retractedInput.NowOn -= new UpdateIOPointState(_nowRetracted);
            }
            if (_extendedInputOne != null)
            {
                _extendedInputOne.NowOn -= new UpdateIOPointState(_extendedInputOne_NowOn);
                _extendedInputOne.NowOff -= new UpdateIOPointState(_nowRetracted);
            }
            if (_extendedInputTwo != null)
            {
                _extendedInputTwo.NowOn -= new UpdateIOPointState(_extendedInputTwo_NowOn);
                _extendedInputTwo.NowOff -= new UpdateIOPointState(_nowRetracted);
            }
        }

        #endregion
    }
}
