/*
 * Waits for one timer interval as a single-step state machine. The caller sets TimerIntervalTimeMS
 * and NextTask to WaitOnTimer, then calls Go, which passes StarterThreadWaitOnTimer to
 * StartSMTask. The starter clears the safety manager's Cancel flag and runs a one-step iterator.
 * That step's action, StartTimer, arms the timer and sets the step timeout one second past the
 * interval. _tmr_Elapsed stops the timer and calls SetMRE. Cleanup removes the Elapsed handler,
 * and OnError stops the timer.
 */
using System;
using System.Collections.Generic;
using System.Timers;
using System.Diagnostics;

namespace ZalraRex
{
    public class StateMachineTimer : StateMachine
    {
        #region Fields
        /// <summary>
        /// One Timer instance is created in the constructor and reused on every run.
        /// </summary>
        private Timer _tmr;
        private int _tmrTimeMS;

        public enum Tasks { None, WaitOnTimer };
        private Tasks _currentTask;
        #endregion

        #region Constructors
        public StateMachineTimer(string Name, SafetySystem Safety)
        {
            _name = Name;
            _safetyManager = Safety;
            _tmr = new Timer();
            WaitForTimer = new WaitFor(StartTimer);
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Copied into Timer.Interval by StartTimer on each run; Timer.Interval rejects zero or
        /// negative values with an ArgumentException, which StartTimer's catch turns into the error
        /// text.
        /// </summary>
        public int TimerIntervalTimeMS { get { return _tmrTimeMS; } set { _tmrTimeMS = value; } }
        public Tasks NextTask { get { return _currentTask; } set { _currentTask = value; } }
        #endregion

        #region Public Methods
        public void WaitOnTimer()
        {
            StartSMTask(new System.Threading.WaitCallback(StarterThreadWaitOnTimer));
        }
        #endregion

        #region Private and Protected Methods

        public override void Go()
        {
            new TraceEntry("Running Task: " + _currentTask.ToString(), System.Diagnostics.TraceLevel.Info, Name);
            switch (_currentTask)
            {
                case Tasks.WaitOnTimer:
                    WaitOnTimer();
                    break;
                default:
                    // Tasks.None, the default, lands here.
                    throw new TraceException(this.Name, "No New Task Selected");
            }
        }

        #region State Machines
            //All State machines have the same starter - except for timer which needs a different one.
        protected void StarterThreadWaitOnTimer(object data)
        {
            // Cancel is cleared before each run, so a cancel left from an earlier run does not
            // stop this one.
            _safetyManager.Cancel = false; 
            if (!CallStateMachine(StateMachineWaitOnTimer)) return;
            RaiseCompleteEvent();
        }

        //WaitFor's for the State Machines
        protected WaitFor WaitForTimer;
        #endregion

        #region Actions for State Machine
        protected string StartTimer(ref string error, ref bool QuitBeforeExecute)
        {
            try
            {
                // An interval of 5000 ms gives a step timeout of 6000 ms, one second after the
                // timer should fire.
                _timeoutMS = _tmrTimeMS + 1000; //This allows for a full timeout
                new TraceEntry("Starting Start Timer", System.Diagnostics.TraceLevel.Info, this.Name);
                _tmr.Interval = _tmrTimeMS;
                // The handler is added on every run; Cleanup removes it afterwards, so repeated
                // runs do not stack handlers.
                _tmr.Elapsed += _tmr_Elapsed;
                _tmr.Start();
                new TraceEntry("Start Timer", System.Diagnostics.TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry("Start Timer: " + ex.Message, System.Diagnostics.TraceLevel.Info, this.Name);
                // Only the message is kept; StartTimer still returns its description string.
                error = ex.Message;
            }
            return "Start Timer";
        }

        
        #endregion

        #region State Machines (following WaitForEvent Declarations)
        protected IEnumerable<WaitFor> StateMachineWaitOnTimer()
        {
            new TraceEntry("Starting Wait On Timer", System.Diagnostics.TraceLevel.Info, this.Name);
            yield return WaitForTimer;
        }
        #endregion
        #region Flag Change Events
        protected void _tmr_Elapsed(object sender, ElapsedEventArgs e)
        {
            // System.Timers.Timer repeats by default, so it is stopped on the first Elapsed event.
            _tmr.Stop();
            new TraceEntry("Timer Complete", System.Diagnostics.TraceLevel.Info, this.Name);
            SetMRE();
        }
        #endregion
        #endregion

        #region Abstract Class Methods
        protected override void Cleanup()
        {
            // Removes the handler added by StartTimer so the next run subscribes it only once.
            _tmr.Elapsed -= _tmr_Elapsed;
        }

        protected override void OnError()
        {
            // After an error the timer is stopped so it does not keep firing.
            _tmr.Stop();
        }
        #endregion
    }
}
