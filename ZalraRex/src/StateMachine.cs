/*
 * Abstract base for machines that run as a sequence of steps. A subclass passes CallStateMachine
 * an iterator of WaitFor delegates, and each delegate starts one state and returns its name. The
 * loop then blocks on _mre until SetMRE is called (by a child machine's completion, a safety
 * cancel or the subclass) or until _timeoutMS elapses. An error text, a timeout or a
 * safety-manager cancel ends the run with false, and finishing every step returns true. Outcomes
 * go out through StateMachineCompleteEvent, with status events, indicator events and trace entries
 * along the way. _inProcess refuses overlapping runs, and while _singleStepping is set each step
 * also waits for SingleStep.
 */
using System;
using System.Threading;

namespace ZalraRex
{
    public abstract class StateMachine : ISteppingStateMachine
    {
        /// <summary>
        /// Per-step completion signal. SetMRE sets it and each step waits on it with the timeout.
        /// It is reset after every step and by StartSMTask, so an old signal cannot finish a new
        /// wait.
        /// </summary>
        protected ManualResetEvent _mre = new ManualResetEvent(false);
        /// <summary>
        /// Gate for single stepping. SingleStep sets it and the loop resets it right after waking,
        /// so one call releases one step.
        /// </summary>
        protected ManualResetEvent _singleStepMRE = new ManualResetEvent(false);

        /// <summary>
        /// Description sent with a non-error completion event when the safety manager cancels
        /// without a violation or a disabled system.
        /// </summary>
        public const string CANCELED_STRING = "Canceled";

        public event EnhancedEventHandler StateMachineCompleteEvent;
        public event EnhancedEventHandler StateMachineStatusEvent;
        public event StatusIndicatorUpdateEventHandler StateMachineStatusIndicatorEvent;

        public event TestResultEventHandler TestResultEvent;

        protected string _name;
        protected string _error;
        protected SafetySystem _safetyManager = null;
        /// <summary>
        /// Passed to WaitOne for each step. Under WaitHandle rules, -1 waits without limit and 0
        /// only tests the event.
        /// </summary>
        protected int _timeoutMS;
        protected bool _singleStepping = false;
        /// <summary>
        /// True from the start of CallStateMachine's run until it returns by any path. IsBusy
        /// exposes it.
        /// </summary>
        protected bool _inProcess;
        /// <summary>
        /// Holds the SignalError argument of the current run. When false, a step error ends the run
        /// without a completion event or a call to OnError.
        /// </summary>
        protected bool _signalError;

        protected IPart _currentPart = null;

        /// <summary>
        /// Intended to give the SM a chance to cleanup anything that is in an undefined state.
        /// </summary>
        protected abstract void Cleanup();

        #region Public Functions

        /// <summary>
        /// If this is called before the loop reaches its wait, the event stays set and the next
        /// step proceeds at once.
        /// </summary>
        public void SingleStep()
        {
            _singleStepMRE.Set();
        }

        private void _safetyManagerCancel_Event(IEventArgs e)
        {
            // Only error cancels release the step wait early. The loop then sees
            // _safetyManager.Cancel and ends the run.
            if (e.IsError)
            {
                new TraceEntry("Safety Manager Cancel Event: " + e.Description, System.Diagnostics.TraceLevel.Info, _name);
                SetMRE();
            }
        }

        private void _safetyManager_SafetySystemEvent(SafetySystemEventArgs e)
        {

        }

        #endregion

        #region Properties

        public string Name
        {
            get { return _name; }
        }

        public int TimeoutMS
        {
            get { return _timeoutMS; }
        }

        public IPart CurrentPart
        {
            get { return _currentPart; }
            set { _currentPart = value; }
        }

        public bool IsBusy
        {
            get { return _inProcess; }
        }

        #endregion

        #region Protected functions

        /// <summary>
        /// Called at the start of each run in CallStateMachine. It does nothing when no safety
        /// manager was assigned.
        /// </summary>
        protected void SetupSafetyManager()
        {
            if (_safetyManager != null)
            {
                _safetyManager.SafetySystemEvent += new SafetySystemEventDelegate(_safetyManager_SafetySystemEvent);
                _safetyManager.CancelEvent += new EnhancedEventHandler(_safetyManagerCancel_Event);
            }
        }

        protected void CleanupSafetyManager()
        {
            if (_safetyManager != null)
            {
                // Delegate removal matches by target and method, so these new delegate instances
                // detach the handlers added in SetupSafetyManager.
                _safetyManager.SafetySystemEvent -= new SafetySystemEventDelegate(_safetyManager_SafetySystemEvent);
                _safetyManager.CancelEvent -= new EnhancedEventHandler(_safetyManagerCancel_Event);
            }
        }

        /// <summary>
        /// Raises the State Machines Complete Event
        /// </summary>
        protected void RaiseCompleteEvent()
        {
            RaiseCompleteEvent(false);
        }

        protected void RaiseCompleteEvent(string Message)
        {
            if (StateMachineCompleteEvent != null)
                StateMachineCompleteEvent(new EventParams(_name, Message));
        }

        protected void RaiseCompleteEvent(EventParams e)
        {
            if (StateMachineCompleteEvent != null)
                StateMachineCompleteEvent(e);
        }

        /// <summary>
        /// Unlike the other overloads, exceptions thrown by subscribers are caught and traced here
        /// instead of reaching the caller.
        /// </summary>
        protected void RaiseCompleteEvent(bool IsError)
        {

            try
            {
                if (StateMachineCompleteEvent != null)
                {
                    if (IsError)
                    {
                        StateMachineCompleteEvent(new ErrorEventArgs(_name, _name + " Completed"));
                    }
                    else
                    {
                        StateMachineCompleteEvent(new EventParams(_name, _name + " Completed"));
                    }
                }
            }
            catch (Exception err)
            {
                new TraceEntry("Error: " + err.Message, System.Diagnostics.TraceLevel.Error, _name);
            }

        }

        /// <summary>
        /// Raises the State Machines Error Event
        /// </summary>
        protected virtual void RaiseErrorEvent(string Message)
        {
            // Also keeps the message in _error. Unlike CallStateMachine's own error paths, it does
            // not touch _inProcess.
            _error = Message;
            new TraceEntry(Message, System.Diagnostics.TraceLevel.Error, _name);
            if (StateMachineCompleteEvent != null)
                StateMachineCompleteEvent(new ErrorEventArgs(_name, Message));
        }

        /// <summary>
        /// Reports the current status of the machine.
        /// </summary>
        /// <param name="Message"></param>
        protected void RaiseStatusEvent(string Message)
        {
            RaiseStatusEvent(_name, Message);
        }

        /// <summary>
        /// Traces even when nobody is subscribed, whereas the three-argument overload traces only
        /// when there are subscribers.
        /// </summary>
        protected void RaiseStatusEvent(string Sender, string Message)
        {
            new TraceEntry(Message, System.Diagnostics.TraceLevel.Info, _name);
            if (StateMachineStatusEvent != null)
                StateMachineStatusEvent(new EventParams(Sender, Message));
        }

        protected void RaiseStatusEvent(string Sender, string Message, bool IsError)
        {
            if (StateMachineStatusEvent != null)
            {
                if (IsError)
                {
                    new TraceEntry(Message, System.Diagnostics.TraceLevel.Error, _name);
                    StateMachineStatusEvent(new ErrorEventArgs(Sender, Message));
                }
                else
                {
                    new TraceEntry(Message, System.Diagnostics.TraceLevel.Info, _name);
                    StateMachineStatusEvent(new EventParams(Sender, Message));
                }
            }
        }

        /// <summary>
        /// The indicator overloads differ only in which StatusIndicatorUpdateEventArgs constructor
        /// they call. Each one traces before checking for subscribers.
        /// </summary>
        protected void RaiseStatusIndicatorEvent(string Description, string Status, StatusIndicator.Colors Color)
        {
            new TraceEntry(Description + ": " + Status, System.Diagnostics.TraceLevel.Info, _name);

            if (StateMachineStatusIndicatorEvent != null)
                StateMachineStatusIndicatorEvent(new StatusIndicatorUpdateEventArgs(Description, Status, Color));
        }

        protected void RaiseStatusIndicatorEvent(string Description, string Status, 
            StatusIndicator.Colors Color, bool UseBigColors)
        {
            new TraceEntry(Description + ": " + Status, System.Diagnostics.TraceLevel.Info, _name);

            if (StateMachineStatusIndicatorEvent != null)
                StateMachineStatusIndicatorEvent(new StatusIndicatorUpdateEventArgs(Description, Status, Color, UseBigColors));
        }

        protected void RaiseStatusIndicatorEvent(string Description, string Status, 
            StatusIndicator.Colors Color, bool UseBigColors, bool UseBackgroundColors )
        {
            new TraceEntry(Description + ": " + Status, System.Diagnostics.TraceLevel.Info, _name);

            if (StateMachineStatusIndicatorEvent != null)
                StateMachineStatusIndicatorEvent(new StatusIndicatorUpdateEventArgs(Description, Status, Color, UseBigColors, UseBackgroundColors ));
        }

        protected void RaiseImportantStatusIndicatorEvent(string Description, string Status, StatusIndicator.Colors Color)
        {
            new TraceEntry(Description + ": " + Status, System.Diagnostics.TraceLevel.Info, _name);

            if (StateMachineStatusIndicatorEvent != null)
            {
                StatusIndicatorUpdateEventArgs e = new StatusIndicatorUpdateEventArgs(Description, Status, Color);
                // Setting PushToTop is the only difference from the matching
                // RaiseStatusIndicatorEvent overload.
                e.PushToTop = true;
                StateMachineStatusIndicatorEvent(e);
            }
        }

        protected void RaiseImportantStatusIndicatorEvent(string Description, string Status,
            StatusIndicator.Colors Color, bool UseBigColors)
        {
            new TraceEntry(Description + ": " + Status, System.Diagnostics.TraceLevel.Info, _name);

            if (StateMachineStatusIndicatorEvent != null)
            {
                StatusIndicatorUpdateEventArgs e = new StatusIndicatorUpdateEventArgs(Description, Status, Color, UseBigColors);
                e.PushToTop = true;
                StateMachineStatusIndicatorEvent(e);
            }
        }

        protected void RaiseImportantStatusIndicatorEvent(string Description, string Status,
            StatusIndicator.Colors Color, bool UseBigColors, bool UseBackgroundColors)
        {
            new TraceEntry(Description + ": " + Status, System.Diagnostics.TraceLevel.Info, _name);

            if (StateMachineStatusIndicatorEvent != null)
            {
                StatusIndicatorUpdateEventArgs e = new StatusIndicatorUpdateEventArgs(Description, Status, Color, UseBigColors, UseBackgroundColors);
                e.PushToTop = true;
                StateMachineStatusIndicatorEvent(e);
            }
        }

        protected void RaiseTestResultEvent(TestResult Result)
        {
            new TraceEntry("Raising Test Result Event", System.Diagnostics.TraceLevel.Info, _name);

            if (TestResultEvent != null)
                TestResultEvent(Result);
        }

        /// <summary>
        /// Starts a state machine execution threat ( pointed by WaitCallback), resetting MRE.
        /// </summary>
        /// <param name="method"></param>
        protected void StartSMTask(WaitCallback method)
        {
            new TraceEntry("Resetting MRE", System.Diagnostics.TraceLevel.Verbose, _name);
            // Both events are reset before queuing so that a signal left from an earlier run
            // cannot satisfy the first wait. The method then runs on a thread-pool thread, so any
            // events it raises arrive off the caller's thread.
            _mre.Reset();
            _singleStepMRE.Reset();
            ThreadPool.QueueUserWorkItem(method);   //start the machine out
        }

        protected void StartSMTask(WaitCallback method, object state)
        {
            new TraceEntry("Resetting MRE with new state", System.Diagnostics.TraceLevel.Verbose, _name);
            _mre.Reset();
            _singleStepMRE.Reset();
            ThreadPool.QueueUserWorkItem(method, state);   //start the machine out
        }

        /// <summary>
        /// Shaped as a completion handler for a child machine. It records the child's error in
        /// _error and releases the current step wait, so the loop reports that error once WaitOne
        /// returns.
        /// </summary>
        protected void ChildStateMachineComplete(IEventArgs e)
        {
            if (e.IsError) _error = e.Description;
            new TraceEntry(string.Format("{0} Completed with {1}", e.Sender, ((e.IsError == true) ? "error" : "success")),
                System.Diagnostics.TraceLevel.Info, _name);
            SetMRE();
        }

        protected void SetMRE()
        {
            new TraceEntry("Setting MRE", System.Diagnostics.TraceLevel.Verbose, _name);
            _mre.Set();
        }

        /// <summary>
        /// Called on the cancel path of CallStateMachine, and on the step-error path only when
        /// SignalError is true. Empty by default.
        /// </summary>
        protected virtual void OnError() { }
        #endregion

        #region Public Virtual Interface

        /// <summary>
        /// Starts the state machine execution.
        /// </summary>
        public virtual void Go()
        {

        }

        public virtual string CurrentStatus()
        {
            // Reports "Busy" while a run is active and an empty string otherwise.
            return ((_inProcess == true) ? "Busy" : string.Empty);
        }

        /// <summary>
        /// Called once after all steps succeed, before the safety handlers are detached. Empty by
        /// default.
        /// </summary>
        protected virtual void OnComplete() { }

        public virtual void AutoMode()
        {

        }

        public virtual void Stop()
        {

        }

        protected bool CallStateMachine(StateMachineMethod SMMethod)
        {
            // Defaults to raising no completion event on success while still signalling errors.
            return CallStateMachine(SMMethod, false, true);
        }

        protected bool CallStateMachine(StateMachineMethod SMMethod, bool SignalWhenDone)
        {
            return CallStateMachine(SMMethod, SignalWhenDone, true);
        }

        protected bool CallStateMachine(StateMachineMethod SMMethod, bool SignalWhenDone, bool SignalError)
        {
            try
            {
                // A second call while a run is active is refused with a TracingErrorEventArgs
                // completion and a return of false, and the active run's state is left untouched.
                if (_inProcess == true)
                {
                    string busyError = "State machine already executing!  Wait until current execution complete.";
                    new TraceEntry(busyError, System.Diagnostics.TraceLevel.Error, _name);
                    if (StateMachineCompleteEvent != null)
                        StateMachineCompleteEvent(new TracingErrorEventArgs(_name, busyError));
                    return false;
                }
                _inProcess = true;
                _error = string.Empty;
                _signalError = SignalError;
                bool Skiped = false;
                SetupSafetyManager();

                // The iterator is advanced lazily, so subclass code between yields runs here, in
                // step with the waits.
                foreach (WaitFor f in SMMethod())
                {
                    // Cleared on every step so that an error from the previous step is not carried
                    // into this one.
                    _error = string.Empty;
                    string state;
                    try
                    {
                        // An exception from waiting on the gate is only traced, and the step then
                        // runs anyway.
                        if (_singleStepping == true)
                        {
                            _singleStepMRE.WaitOne();
                            _singleStepMRE.Reset();
                        }
                    }
                    catch (Exception err)
                    {
                        new TraceEntry("Error In StateMachine Execution Loop: " + err.Message, System.Diagnostics.TraceLevel.Error, _name);
                    }
                    new TraceEntry("Starting Next State", System.Diagnostics.TraceLevel.Verbose, _name);
                    Skiped = false;
                    // The step may write an error into _error, or set Skiped to true to say it has
                    // nothing to wait for.
                    state = f(ref _error, ref Skiped);
                    if (Skiped == true)
                    {
                        new TraceEntry("No need to execute " + state, System.Diagnostics.TraceLevel.Verbose, _name);
                    }
                    else
                    {
                        new TraceEntry("Waiting for " + state, System.Diagnostics.TraceLevel.Verbose, _name);
                    }

                    // The wait happens only when the step reported no error, was not skipped and
                    // no cancel is pending. Example: with _timeoutMS at 5000 and no SetMRE within
                    // five seconds, _error becomes "Timeout executing " plus the state name, and
                    // the run ends below.
                    if (_error == string.Empty)
                    {
                        if (_safetyManager == null || _safetyManager.Cancel == false)
                        {
                            try
                            {
                                if (Skiped == false)
                                    if (_mre.WaitOne(_timeoutMS, false) == false)
                                        _error = "Timeout executing " + state;
                            }
                            catch (Exception err)
                            {
                                new TraceEntry("Error: " + err.Message, System.Diagnostics.TraceLevel.Error, _name);
                            }
                        }
                    }
                    // Cleanup runs after every step whatever its outcome, and _mre is reset so
                    // that the next step waits for a fresh signal.
                    Cleanup();
                    _mre.Reset();
                    if (_error != string.Empty)
                    {
                        new TraceEntry("Error in " + state + " Details: " + _error, System.Diagnostics.TraceLevel.Error, _name);
                        // With SignalError false, the run still returns false and clears
                        // _inProcess. It does not, however, detach the safety handlers, raise the
                        // completion event, clear single stepping or call OnError.
                        if (_signalError)
                        {
                            CleanupSafetyManager();
                            if (StateMachineCompleteEvent != null)
                                StateMachineCompleteEvent(new TracingErrorEventArgs(_name, _error));
                            _singleStepping = false;
                            OnError();
                        }
                        _inProcess = false;
                        return false;
                    }
                    // A pending cancel ends the run. A violated or disabled safety system is
                    // reported as an error naming which one applies, and any other cancel as a
                    // non-error event carrying CANCELED_STRING. Both paths call OnError.
                    if (_safetyManager != null && _safetyManager.Cancel == true)
                    {
                        if (_safetyManager.IsViolated() || _safetyManager.IsEnabled() == false)
                        {
                            new TraceEntry(state + " interrupted by Safety System.", System.Diagnostics.TraceLevel.Info, _name);
                            CleanupSafetyManager();
                            if (StateMachineCompleteEvent != null)
                            {
                                StateMachineCompleteEvent
                                    (new ErrorEventArgs(_name, "Safety System " + ((_safetyManager.IsViolated() == true) ? "Violation" : "Not Enabled")));
                            }
                        }
                        else
                        {
                            new TraceEntry(state + " Canceled", System.Diagnostics.TraceLevel.Info, _name);
                            CleanupSafetyManager();
                            //set the last state to canceled.
                            if (StateMachineCompleteEvent != null)
                                StateMachineCompleteEvent(new EventParams(_name, CANCELED_STRING));
                        }

                        _singleStepping = false;
                        OnError();
                        _inProcess = false;
                        return false;
                    }
                    new TraceEntry(state + " completed.", System.Diagnostics.TraceLevel.Verbose, _name);
                }

                // Re-checks _error once the iterator is exhausted, because _error can also be
                // written outside the step loop, for example by ChildStateMachineComplete.
                if (_error != string.Empty)
                {
                    new TraceEntry(_name + " completed with error. Details: " + _error, System.Diagnostics.TraceLevel.Error, _name);
                    _singleStepping = false;
                    if (_signalError)
                    {
                        CleanupSafetyManager();
                        if (StateMachineCompleteEvent != null)
                            StateMachineCompleteEvent(new TracingErrorEventArgs(_name, _error));
                    }
                    _inProcess = false;
                    return false;
                }
                _singleStepping = false;

                // _inProcess is cleared before OnComplete runs, so an override sees IsBusy as
                // false. The completion event is raised only when SignalWhenDone is true.
                _inProcess = false;
                OnComplete();
                CleanupSafetyManager();

                if (SignalWhenDone == true && StateMachineCompleteEvent != null)
                    StateMachineCompleteEvent(new EventParams(_name, _name + " Completed"));

                return true;  //if it got here, it was safe


            }
            catch (Exception err)
            {
                // Any exception from the iterator, a step or an event handler lands here. It is
                // reported through RaiseErrorEvent, which raises an ErrorEventArgs whether or not
                // SignalError was set.
                new TraceEntry("CallStateMachine Failed: " + err.Message, System.Diagnostics.TraceLevel.Error, _name);
                RaiseErrorEvent(err.Message);
                _inProcess = false;
                return false;
            }
        }

        public virtual void StartSingleStepping(string State)
        {

        }

        public virtual void SingleCycle(string State)
        { 
        }

        /// <summary>
        /// Returns null unless a subclass overrides it, so callers must handle a null array.
        /// </summary>
        public virtual string[] GetStates()
        {
            return null;
        }

        #endregion

    }
}
