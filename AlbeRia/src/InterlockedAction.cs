/*
 * Runs a callback at most once per cycle: Start invokes it only when it is neither running nor
 * completed, and those flags stay set until SetCompleted or ClearCompleted resets them. Every flag
 * change happens under one lock, so concurrent Start calls cannot both launch the callback.
 */
using System;

namespace AlbeRia
{
    public class InterlockedAction<T>
    {
        private object _lockObject;
        private Boolean _inProcess;
        private Boolean _completed;
        private Action<T> _callbackFunction;

        public InterlockedAction(Action<T> callbackFunction)
        {
            _lockObject = new object();
            _inProcess = false;
            _completed = false;
            _callbackFunction = callbackFunction;
        }
        public void Start(T state)
        {
            lock (_lockObject)
            {
                if (_inProcess)
                    return;
                if (_completed)
                    return;
                _inProcess = true;

                // The callback runs while the lock is held, so SetCompleted and ClearCompleted on
                // other threads wait for it to return; the same thread may call them from inside
                // the callback because the lock is reentrant.
                _callbackFunction(state);
            }
        }

        public void Start()
        {
            this.Start(default(T));
        }
        
        public Boolean SetCompleted(Boolean completed)
        {
            return completed ? this.SetCompleted() : this.ClearCompleted();
        }
        
        /// <summary>
        /// Returns whether the action was running, so a caller can tell a normal finish from a
        /// repeated one; after this, Start does nothing until ClearCompleted.
        /// </summary>
        public Boolean SetCompleted()
        {
            lock (_lockObject)
            {
                Boolean retVal = _inProcess;
                _inProcess = false;
                _completed = true;

                return retVal;
            }
        }

        /// <summary>
        /// Resets both flags so the next Start runs the callback again, and returns the previous
        /// running state.
        /// </summary>
        public Boolean ClearCompleted()
        {
            lock (_lockObject)
            {
                Boolean retVal = _inProcess;
                _inProcess = false;
                _completed = false;

                return retVal;
            }
        }

        public Boolean IsRunning
        {
            get
            {
                return _inProcess;
            }
        }

        public Boolean IsCompleted
        {
            get
            {
                return _completed;
            }
        }
    }
}
