/*
 * Locks and unlocks a door through one output and confirms each change on a locked-feedback input.
 * Go chooses LockDoor or UnLockDoor from IntendToLock, and each starts a starter method through
 * StartSMTask. The starter finishes at once when the feedback already matches, refuses to lock an
 * open door, and otherwise runs a one-step iterator. That iterator's WaitFor attaches a feedback
 * handler and then drives the output. Separately, a safety-system violation event turns the output
 * off regardless of any running job.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Threading;
using LogixInterfaceDotNet;

#endregion

namespace ZalraRex
{

    public class StateMachineLockingDoor:StateMachine, ILockingDoor 
    {
        #region members
        private InputPoint _doorClosedInput;
        private InputPoint _doorLockedInput;

        private OutputPoint _doorLockOutput;

        /// <summary>
        /// Direction chosen for Go: true locks, false (the default) unlocks.
        /// </summary>
        private bool _intendToLock;

        private WaitFor WaitForDoorToLock;
        private WaitFor WaitForDoorToUnLock;
        #endregion

        #region ctor
        /// <summary>
        /// Subscribes to the safety event once per instance, here; Cleanup does not detach it. A
        /// null Safety throws NullReferenceException at this point.
        /// </summary>
        public StateMachineLockingDoor(String Name, 
                                       InputPoint DoorClosedInput,
                                       InputPoint DoorLockedInput,
                                       OutputPoint DoorLockOutput, 
                                       int DoorLockTimeoutMS,
                                       SafetySystem Safety)
        {
            _name = Name;
            _safetyManager = Safety;
            _safetyManager.SafetySystemEvent += new SafetySystemEventDelegate(_safetyManager_SafetySystemEvent);
            _doorClosedInput = DoorClosedInput;
            _doorLockedInput = DoorLockedInput;
            _doorLockOutput = DoorLockOutput;
            _timeoutMS = DoorLockTimeoutMS;

            WaitForDoorToLock = new WaitFor(StartLockingDoor);
            WaitForDoorToUnLock = new WaitFor(StartUnLockingDoor);
        }
        #endregion

        #region public methods
        public void LockDoor()
        {
            StartSMTask(new System.Threading.WaitCallback(LockDoorStarterThread));
        }

        public void UnLockDoor()
        {
            StartSMTask(new System.Threading.WaitCallback(UnLockDoorStarterThread));
        }

        public override void Go()
        {
            if (_intendToLock)
            {
                LockDoor();
            }
            else
            {
                UnLockDoor();
            }
        }
        #endregion

        #region public properties
        public bool IntendToLock
        {
            get { return _intendToLock; }
            set { _intendToLock = value; }
        }
        #endregion

        #region private Methods

        /// <summary>
        /// The already-locked test comes before the door-closed test, so a door reporting locked
        /// completes even if it reads open. An open door is reported through RaiseErrorEvent with
        /// no output change. On the state machine path this method raises no completion itself; the
        /// call passes true, where the actuator starters pass false.
        /// </summary>
        private void LockDoorStarterThread(object data)
        {
            // If feedback already reads locked, the output is still turned on so the command
            // matches the state.
            if (CheckLocked())
            {
                new TraceEntry("Door already locked", System.Diagnostics.TraceLevel.Verbose, _name);
                Lock();
                RaiseCompleteEvent();
                return;
            }

            if (_doorClosedInput.Off)
            {
                new TraceEntry("Door must be closed before locking may be achieved", System.Diagnostics.TraceLevel.Verbose, _name);
                RaiseErrorEvent(_name + " must be closed before locking may be achieved");
                return;
            }

            else if (!CallStateMachine(new StateMachineMethod(StateMachineLockDoor), true))
            {
                return;
            }
        }

        /// <summary>
        /// If the feedback already reads unlocked, the output is still turned off to match and
        /// completion is raised. Unlocking has no door-closed check.
        /// </summary>
        private void UnLockDoorStarterThread(object data)
        {
            if (!CheckLocked())
            {
                Unlock();
                RaiseCompleteEvent();
                return;
            }

            if (!CallStateMachine(new StateMachineMethod(StateMachineUnLockDoor), true))
            {
                return;
            }
        }

        /// <summary>
        /// The feedback handler is attached before Lock is called, so the rise that follows the
        /// output change has a handler in place. Exceptions are traced and returned through error.
        /// </summary>
        private string StartLockingDoor(ref string error, ref bool QuitBeforeExecute)
        {
            string Message = "Start Lock Door";
            RaiseStatusEvent(Message);
            try
            {
                new TraceEntry(string.Format("Starting {0}", Message), System.Diagnostics.TraceLevel.Info, this.Name);
                _doorLockedInput.NowOn += new UpdateIOPointState(_doorLockedInput_NowOn);
                Lock();
                new TraceEntry(Message, System.Diagnostics.TraceLevel.Info, this.Name);

            }
            catch (Exception err)
            {
                new TraceEntry(Message + ": "+ err.Message, System.Diagnostics.TraceLevel.Info, this.Name);
                error = err.Message;
            }
            return Message;
        }

        /// <summary>
        /// Mirrors StartLockingDoor, waiting on the fall of the locked feedback instead of its
        /// rise.
        /// </summary>
        private string StartUnLockingDoor(ref string error, ref bool QuitBeforeExecute)
        {
            string Message = "Start UnLock Door";
            RaiseStatusEvent(Message);
            try
            {
                new TraceEntry(string.Format("Starting {0}", Message), System.Diagnostics.TraceLevel.Info, this.Name);

                _doorLockedInput.NowOff += new UpdateIOPointState(_doorLockedInput_NowOff);
                Unlock();
                new TraceEntry( Message, System.Diagnostics.TraceLevel.Info, this.Name);
                
            }
            catch (Exception err)
            {
                new TraceEntry(Message + ": " + err.Message, System.Diagnostics.TraceLevel.Info, this.Name);
                error = err.Message;
            }
            return Message;
        }

        #region State Machine methods
        /// <summary>
        /// One wait only; all the output work happens in StartLockingDoor when the wait begins.
        /// </summary>
        private IEnumerable<WaitFor> StateMachineLockDoor()
        {
            new TraceEntry("Starting Lock Door", System.Diagnostics.TraceLevel.Info, this.Name);
 
            yield return WaitForDoorToLock;
        }

        private IEnumerable<WaitFor> StateMachineUnLockDoor()
        {
            new TraceEntry("Starting UnLock Door", System.Diagnostics.TraceLevel.Info, this.Name);


            yield return WaitForDoorToUnLock;
        }
        #endregion
        private void Lock()
        {
            new TraceEntry("Lock Called", System.Diagnostics.TraceLevel.Info, this.Name);
            _doorLockOutput.TurnOn();
        }

        private void Unlock()
        {
            new TraceEntry("Unlock Called", System.Diagnostics.TraceLevel.Info, this.Name);
            
            _doorLockOutput.TurnOff();
        }

        /// <summary>
        /// Reads the locked-feedback input and traces its state on every call.
        /// </summary>
        private bool CheckLocked()
        {
            new TraceEntry(string.Format("Door {0}", (_doorLockedInput.On ? "Locked" : "unlocked")), System.Diagnostics.TraceLevel.Info, this.Name);
            return _doorLockedInput.On;
        }
        #endregion

        #region events
        private void _doorLockedInput_NowOn()
        {
            new TraceEntry("Door is locked", System.Diagnostics.TraceLevel.Info, this.Name);
            SetMRE();
        }

        private void _doorLockedInput_NowOff()
        {
            new TraceEntry("Door is unlocked", System.Diagnostics.TraceLevel.Info, this.Name);
            SetMRE();
        }

        /// <summary>
        /// Any violation turns the lock output off. A failure is traced and raised as an error
        /// event so it does not escape the safety event.
        /// </summary>
        private void _safetyManager_SafetySystemEvent(SafetySystemEventArgs e)
        {
            try
            {
                if (e.SystemViolated)
                    Unlock();
            }
            catch (Exception err)
            {
                new TraceEntry(String.Format("Door unlock error on estop: {0}", err.Message), System.Diagnostics.TraceLevel.Error, _name);
                RaiseErrorEvent(String.Format("Door unlock error on estop: {0}", err.Message));
            }
        }
        #endregion
        #region Cleanup

        /// <summary>
        /// Detaches one subscription of each feedback handler; the safety subscription made in the
        /// constructor stays.
        /// </summary>
        protected override void Cleanup()
        {

            //Unsubscribe events
            _doorLockedInput.NowOn -= new UpdateIOPointState(_doorLockedInput_NowOn);

            _doorLockedInput.NowOff -= new UpdateIOPointState(_doorLockedInput_NowOff);
        }

        #endregion

        /// <summary>
        /// Read-only access to the points passed to the constructor.
        /// </summary>
        public InputPoint DoorClosedInput 
        {
            get { return _doorClosedInput; }
        }

        public InputPoint DoorLockedInput 
        {
            get { return _doorLockedInput; }
        }

        public OutputPoint DoorLockOutput 
        { 
            get{ return _doorLockOutput; } 
        }
 
    }
}
