/*
 * Runs a timer while a watched input, raw or debounced, is at a chosen trigger state, and reports
 * when the time has passed through IsTimeElapsed and TimerDoneEvent. A change to the trigger state
 * starts the timer. A change away stops it and clears the flag only when ShutOffTimerOnClear is
 * set. Each firing stops the timer, so a repeating timer fires once per start until the next
 * trigger-state change enables it again. A one-shot timer calls Quit after firing, which drops the
 * timer and unsubscribes from the input.
 */
using System;
using System.Timers;

namespace ZalraRex
{
    public class InputTriggerTimer
    {
        private System.Timers.Timer _timer;
        public event EventHandler TimerDoneEvent;
        /// <summary>
        /// Public field behind IsTimeElapsed; set when the timer fires and cleared by Reset or by a
        /// clear with ShutOffTimerOnClear.
        /// </summary>
        public bool _IsTimeElapsed;
        private InputPoint _InputToTriggerOn;
        private DebouncedInputPoint _DebouncedInputToTriggerOn;
        private bool _triggerState;
        private bool _shutOffTimerOnClear;
        private bool _isOneShot;
        private string _triggerName;
        private string _inputName;

        /// <summary>
        /// ScanTime is the timer interval in milliseconds; if the input already sits at
        /// TriggerState, timing starts here instead of waiting for a change event.
        /// </summary>
        public InputTriggerTimer(InputPoint InputToTriggerOn, int ScanTime, bool TriggerState, bool ShutOffTimerOnClear, bool IsOneShot, string Name)
        {            
            _InputToTriggerOn = InputToTriggerOn;           
            _triggerName = Name;
            _inputName = InputToTriggerOn.Name;
            _triggerState = TriggerState;           
            _isOneShot = IsOneShot;
            _shutOffTimerOnClear = ShutOffTimerOnClear;
            _timer = new System.Timers.Timer(ScanTime);
            _timer.Elapsed += new System.Timers.ElapsedEventHandler(_timer_Elapsed);                

            if (IsOneShot)
                _timer.AutoReset = false;
            _InputToTriggerOn.NewState += new UpdateIOPoint(_InputToTriggerOn_NewState);

            if (_InputToTriggerOn.State == TriggerState)
            {
                _timer.Enabled = true;
            }
        }

        /// <summary>
        /// Same behaviour as the raw-input constructor, but follows the debounced state and its
        /// NewState event.
        /// </summary>
        public InputTriggerTimer(DebouncedInputPoint DebouncedInputToTriggerOn, int ScanTime, bool TriggerState, bool ShutOffTimerOnClear, bool IsOneShot, string Name)
        {
            if(Name == "Tote Release Timer")
            {
                _triggerName = Name;
            }

            _DebouncedInputToTriggerOn = DebouncedInputToTriggerOn;
            _triggerName = Name;
            _inputName = DebouncedInputToTriggerOn.Name;
            _triggerState = TriggerState;
            _shutOffTimerOnClear = ShutOffTimerOnClear;
            _isOneShot = IsOneShot;
            _timer = new System.Timers.Timer(ScanTime);
            _timer.Elapsed += new System.Timers.ElapsedEventHandler(_timer_Elapsed);

            if (IsOneShot)
                _timer.AutoReset = false;
            _DebouncedInputToTriggerOn.NewState += new UpdateIOPoint(_InputToTriggerOn_NewState);

            if (_DebouncedInputToTriggerOn.State == TriggerState)
            {
                _timer.Enabled = true;
            }
        }

        /// <summary>
        /// Timer without an input: it starts at once. The trigger state and clear option keep their
        /// default false and are never consulted, since no input handler is attached.
        /// </summary>
        public InputTriggerTimer(int ScanTime, string Name, bool IsOneShot)
        {
            _triggerName = Name;
            _inputName = string.Empty;
            _isOneShot = IsOneShot;
            _timer = new System.Timers.Timer(ScanTime);
            _timer.Elapsed += new System.Timers.ElapsedEventHandler(_timer_Elapsed);
            if (IsOneShot)
                _timer.AutoReset = false;
            _timer.Enabled = true;
        }

        /// <summary>
        /// Repeated calls do nothing further because each step checks for null; once it has run,
        /// the instance cannot be started again.
        /// </summary>
        public void Quit()
        {
            if (_timer != null)
            {
                _timer.Enabled = false;
                // After Quit, _timer is null; the input handlers are removed below so that no input
                // change reaches it.
                _timer = null;
            }
            if (_InputToTriggerOn != null)
            {
                // A new delegate for the same instance and method compares equal, so this removes
                // the handler added in the constructor.
                _InputToTriggerOn.NewState -= new UpdateIOPoint(_InputToTriggerOn_NewState);
                _InputToTriggerOn = null;
            }
            if (_DebouncedInputToTriggerOn != null)
            {
                _DebouncedInputToTriggerOn.NewState -= new UpdateIOPoint(_InputToTriggerOn_NewState);
                _DebouncedInputToTriggerOn = null;
            }
        }

        private void _InputToTriggerOn_NewState(int address, bool state)
        {
            if (state == _triggerState)
            {
                _timer.Enabled = true;
                new TraceEntry("TriggerTimer " + _triggerName + " State Triggered for Input: " + _inputName, System.Diagnostics.TraceLevel.Info, "IO");
                new TraceEntry("TriggerTimer " + _triggerName + " State Triggered ", System.Diagnostics.TraceLevel.Verbose, "System Status");
            }
            else
            {
                // Without ShutOffTimerOnClear, a running timer keeps counting after the input
                // leaves the trigger state, and a set elapsed flag stays set.
                if (_shutOffTimerOnClear)
                {
                    _timer.Enabled = false;
                    _IsTimeElapsed = false;
                    
                    new TraceEntry("TriggerTimer " + _triggerName + " State Cleared for Input: " + _inputName, System.Diagnostics.TraceLevel.Info, "IO");
                    new TraceEntry("TriggerTimer " + _triggerName + " State Cleared ", System.Diagnostics.TraceLevel.Verbose, "System Status");
                }
            }
        }

        private void _timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            new TraceEntry("TriggerTimer " + _triggerName + " Fired for Input: " + _inputName, System.Diagnostics.TraceLevel.Info, "IO");
            new TraceEntry("TriggerTimer " + _triggerName + " Fired ", System.Diagnostics.TraceLevel.Verbose, "System Status");
            // Elapsed is raised on a pool thread and can arrive after Quit has nulled _timer,
            // hence the check; TimerDoneEvent is raised either way.
            if (_timer != null)
            {
                _timer.Enabled = false;
                _IsTimeElapsed = true;
            }
            if (TimerDoneEvent != null)
                TimerDoneEvent(this, EventArgs.Empty);

            // TimerDoneEvent subscribers run before Quit unsubscribes from the input.
            if (_isOneShot)
                Quit();
        }

        public bool IsTimeElapsed
        {
            get { return _IsTimeElapsed; }
        }

        /// <summary>
        /// Stops the timer and clears the flag but keeps the input subscription, so the next change
        /// to the trigger state starts timing again.
        /// </summary>
        public void Reset()
        {
            if (_timer != null)
                _timer.Enabled = false;
            _IsTimeElapsed = false;
        }
    }
}
