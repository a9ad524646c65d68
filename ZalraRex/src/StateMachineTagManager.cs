/*
 * Runs a single tag read or write as a one-step state machine on top of the StateMachine base. The
 * caller sets CurrentTag, ReadValue or WriteValue, and NextTask, then calls Go; Go dispatches to
 * Read or Write, which hand a starter method to StartSMTask. The starter runs CallStateMachine
 * over an iterator that yields one WaitFor. For a write, StartTagWrite writes through the tag
 * manager and calls SetMRE at once. For a read, StartTagRead subscribes to the tag's update event,
 * and the handler calls SetMRE when the tag changes, recording an error if the new value differs.
 * Cleanup unsubscribes the handlers and clears the tag and both values.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace ZalraRex
{
    public class StateMachineTagManager : StateMachine
    {
        /// <summary>
        /// Supplies the machine's name and performs every write; reads only listen to the tag's own
        /// update event.
        /// </summary>
        private ITagManager _tagManager;

        public StateMachineTagManager(ITagManager TagManager)
        {
            _tagManager = TagManager;
            // For a manager named "Pump" the name becomes "Pump State Machine".
            _name =_tagManager.Name + " State Machine";
            // Each WaitFor wraps a start method and is built once here; the iterators below yield
            // these same instances on every run.
            WaitForTagWrite = new WaitFor(StartTagWrite);
            WaitForTagRead = new WaitFor(StartTagRead);
        }

        public override void Stop()
        {
            // _error is set before SetMRE, so whatever is released by the signal sees the stop as
            // an error.
            _error = "External stop";
            SetMRE();
        }

        public enum Tasks { None, Read, Write };
        private Tasks _currentTask;

        /// <summary>
        /// Must be Read or Write before Go runs; None reaches the default branch and throws.
        /// </summary>
        public Tasks NextTask { get { return _currentTask; } set { _currentTask = value; } }

        private Tag _currentTag;

        public Tag CurrentTag { get { return _currentTag; } set { _currentTag = value; } }

        private object _writeTagValue;
        private object _readTagValue;

        /// <summary>
        /// Both values are write-only and are nulled by Cleanup, so they must be set again before
        /// each run.
        /// </summary>
        public object WriteValue { set { _writeTagValue = value; } }
        public object ReadValue { set { _readTagValue = value; } }

        public void Read()
        {
            StartSMTask(new System.Threading.WaitCallback(ReadStarterThread));
        }

        public void Write()
        {
            StartSMTask(new System.Threading.WaitCallback(WriteStarterThread));
        }
        public override void Go()
        {
            new TraceEntry("Running Task: " + _currentTask.ToString(), System.Diagnostics.TraceLevel.Info, Name);
            switch (_currentTask)
            {
                case Tasks.Read:
                    Read();
                    break;
                case Tasks.Write:
                    Write();
                    break;
                default:
                    // Tasks.None, or any value outside the enum, lands here.
                    throw new TraceException(this.Name, "No New Task Selected");
            }
        }

        private void ReadStarterThread(object data)
        {
            // When CallStateMachine returns false the thread ends without raising the completion
            // event.
            if (!CallStateMachine(StateMachineRead)) return;
            RaiseCompleteEvent();
        }
        private void WriteStarterThread(object data)
        {
            if (!CallStateMachine(StateMachineWrite)) return;
            RaiseCompleteEvent();
        }

        /// <summary>
        /// One step: yielding WaitForTagRead makes CallStateMachine run StartTagRead.
        /// </summary>
        IEnumerable<WaitFor> StateMachineRead()
        {
            yield return WaitForTagRead;
        }

        IEnumerable<WaitFor> StateMachineWrite()
        {
            yield return WaitForTagWrite;
        }

        private WaitFor WaitForTagWrite;
        private WaitFor WaitForTagRead;

        private string StartTagRead(ref string error, ref bool QuitBeforeExecute)
        {
            try
            {
                new TraceEntry(string.Format("Starting Tag Read for {0}, Value: {1}", _currentTag.Name, _readTagValue), System.Diagnostics.TraceLevel.Info, this.Name);
                // Timeout.Infinite (-1) means no time limit for this step.
                _timeoutMS = System.Threading.Timeout.Infinite;
                
                // The comparison uses the Value object's Equals, so the types must match as well:
                // an int 1 does not equal a long 1. A null Value throws here, and the catch turns
                // that into the error text.
                if (_currentTag.Value.Equals(_readTagValue) == true)
                {
                    // The tag already holds the expected value, so no handler is subscribed and
                    // the step is flagged to end before waiting.
                    QuitBeforeExecute = true;
                }
                else
                {
                    // The read completes only when the tag raises its next update; Cleanup removes
                    // this subscription.
                    _currentTag.TagUpdateEvent += _currentTag_TagUpdateEvent_Read;
                }

                new TraceEntry(string.Format("Tag Read {0}, Value: {1}", _currentTag.Name, _readTagValue), System.Diagnostics.TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Tag Read {0}: {1}", _currentTag.Name, ex.Message), System.Diagnostics.TraceLevel.Info, this.Name);
                // The error text is the exception message followed by the tag name, for example
                // "Timeout - Tank1".
                error = string.Format("{0} - {1}", ex.Message, _currentTag.Name);
            }
            // Returned whether or not an exception occurred; failure is reported only through the
            // error parameter.
            return "Tag Read for " + _currentTag.Name;

        }

        private string StartTagWrite(ref string error, ref bool QuitBeforeExecute)
        {
            try
            {
                new TraceEntry(string.Format("Starting Tag Write for {0}, Value: {1}", _currentTag.Name, _writeTagValue), System.Diagnostics.TraceLevel.Info, this.Name);
                _timeoutMS = System.Threading.Timeout.Infinite;
                
                // When the tag already equals the target value, no write happens.
                if (_currentTag.Value.Equals(_writeTagValue) == true)
                {
                    QuitBeforeExecute = true;
                }
                else
                {
                    // The write is followed straight away by SetMRE, so the step completes without
                    // waiting for a tag update event.
                    _tagManager.WriteTag(_currentTag, _writeTagValue);
                    new TraceEntry(TraceLevel.Info, this.Name, "Tag {0} Updated to {1}", CurrentTag.Name, CurrentTag.Value);
                    SetMRE();
                }

                new TraceEntry(string.Format("Tag Write {0}, Value: {1}", _currentTag.Name, _writeTagValue), System.Diagnostics.TraceLevel.Info, this.Name);
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Tag Write {0}: {1}", _currentTag.Name, ex.Message), System.Diagnostics.TraceLevel.Info, this.Name);
                error = string.Format("{0} - {1}", ex.Message, _currentTag.Name);
            }
            return "Tag Write for " + _currentTag.Name;
        }


        void _currentTag_TagUpdateEvent_Read(Tag tag)
        {
            new TraceEntry(TraceLevel.Info, this.Name, "Tag {0} Updated to {1}", CurrentTag.Name, CurrentTag.Value);
            // Both branches call SetMRE; the only difference is whether _error is set before the
            // signal.
            if (tag.Value.Equals(_readTagValue) == false)
            {
                _error = string.Format("Tag {0} value does not match expected value of {1}. Value Read: {2}", tag.Name, _readTagValue, tag.Value);
                SetMRE();
            }
            else
            {
                SetMRE();
            }
        }

        void _currentTag_TagUpdateEvent_Write(Tag tag)
        {
            new TraceEntry(TraceLevel.Info, this.Name, "Tag {0} Updated to {1}", CurrentTag.Name, CurrentTag.Value);
            SetMRE();
        }

        /// <summary>
        /// Removes both handlers; removing a handler that was never added is a no-op in C#. The tag
        /// and both values are then nulled, so the next run needs them set again.
        /// </summary>
        protected override void Cleanup()
        {
            _currentTag.TagUpdateEvent -= _currentTag_TagUpdateEvent_Write;
            _currentTag.TagUpdateEvent -= _currentTag_TagUpdateEvent_Read;

            _currentTag = null;
            _writeTagValue = null;
            _readTagValue = null;
        }

        #region ISteppingStateMachine
        /// <summary>
        /// Stepping needs no preparation here; SingleCycle does the work.
        /// </summary>
        public override void StartSingleStepping(string State)
        {
        }

        public override void SingleCycle(string State)
        {
            // The state name must match an enum member exactly: "Read" gives Tasks.Read, while an
            // unknown name makes Enum.Parse throw. "None" parses but then makes Go throw.
            _currentTask = (StateMachineTagManager.Tasks)Enum.Parse(typeof(StateMachineTagManager.Tasks), State);
            Go();
        }

        public override string[] GetStates()
        {
            // Returns "None", "Read" and "Write", the same names SingleCycle accepts.
            return Enum.GetNames(typeof(Tasks));
        }
        #endregion
    }
}
