/*
 * Abstract base that turns a subclass's synchronous GetVariable and SetVariable into asynchronous
 * calls. Each Async method packs its arguments into a private args object and starts its own
 * BackgroundWorker. The worker's DoWork handler calls the virtual method and raises either a
 * success event with the name and value or a failure event with the exception message. The base
 * GetVariable and SetVariable throw NotImplementedException, so without overrides every async call
 * ends in its failure event.
 */
using System;
using System.ComponentModel;

namespace ZalraRex
{
    public abstract class VariableManager : IVariableManager
    {
        public VariableManager()
        {
            _retrieveBackgroundWorker = new BackgroundWorker();
            _setBackgroundWorker = new BackgroundWorker();

            _retrieveBackgroundWorker.DoWork += new DoWorkEventHandler(_retrieveVariableRunWorkerDoWork);
            _setBackgroundWorker.DoWork += new DoWorkEventHandler(_setVariableRunWorkerDoWork);
        }

        public event VariableRetrievedEventHandler VariableRetrievedEvent;
        public event VariableRetrievalFailureEventHandler VariableRetrievalFailureEvent;
        public event VariableSetEventHandler VariableSetEvent;
        /// <summary>
        /// Failure event for the set path, raised with the variable name and the exception message.
        /// </summary>
        public event VariableSetFailureEventHandler SerialNumberSetFailureEvent;


        #region IVariableManager Members
        

        public void GetVariableAsync(string variableName)
        {
            // BackgroundWorker throws InvalidOperationException when RunWorkerAsync is called
            // while it is still busy, so only one retrieval can be outstanding at a time. Sets use
            // a separate worker and can overlap with it.
            _retrieveBackgroundWorker.RunWorkerAsync(new GetVariableWorkerArgs(variableName));
        }

        /// <summary>
        /// Sets any named variable, using _setBackgroundWorker.
        /// </summary>
        public void SetSerialNumberAsync(string variableName, object variableValue)
        {
            _setBackgroundWorker.RunWorkerAsync(new SetVariableWorkerArgs(variableName, variableValue));
        }

        public virtual object GetVariable(string variableName)
        {
            throw new NotImplementedException("IVariableManager.GetVariable()");
        }

        public virtual void SetVariable(string variableName,
           object variableValue)
        {
            throw new NotImplementedException("IVariableManager.SetVariable()");
        }

        #endregion

        private BackgroundWorker _retrieveBackgroundWorker;
        /// <summary>
        /// Carries the requested name to the worker thread through DoWorkEventArgs.Argument.
        /// </summary>
        private class GetVariableWorkerArgs
        {
            public GetVariableWorkerArgs(string variableName)
            {
                VariableName = variableName;
 
            }
            public GetVariableWorkerArgs()
            {
            }

            public string VariableName { get; set; }
        }

        private class SetVariableWorkerArgs
        {
            public SetVariableWorkerArgs(string variableName,
                object variableValue)
            {
                VariableName = variableName;
                VariableValue = variableValue;
            }
            public SetVariableWorkerArgs()
            {
            }

            public string VariableName { get; set; }
            public object VariableValue { get; set; }
        }

        private BackgroundWorker _setBackgroundWorker;

        private void _retrieveVariableRunWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on a thread-pool thread. The events are raised from here rather than from
            // RunWorkerCompleted, so subscribers are called off the UI thread.
            GetVariableWorkerArgs args = (GetVariableWorkerArgs)(e.Argument);
            string variableName = args.VariableName;
            object variableValue = null;
            try
            {
                variableValue = this.GetVariable(variableName);
                // The event is raised inside the try, so an exception thrown by a subscriber is
                // also reported as a retrieval failure.
                if (VariableRetrievedEvent != null)
                    VariableRetrievedEvent(variableName, variableValue);
            }
            catch (Exception ex)
            {
                if (VariableRetrievalFailureEvent != null)
                    VariableRetrievalFailureEvent(variableName, ex.Message);
            }
        }

        private void _setVariableRunWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            SetVariableWorkerArgs args = (SetVariableWorkerArgs)(e.Argument);
            string variableName = args.VariableName;
            object variableValue = args.VariableValue;
            try
            {
                // Follows the same pattern as retrieval: an exception thrown by a VariableSetEvent
                // subscriber is reported through the failure event.
                this.SetVariable(variableName, variableValue);
                if (VariableSetEvent != null)
                    VariableSetEvent(variableName, variableValue);
            }
            catch (Exception ex)
            {
                if (SerialNumberSetFailureEvent != null)
                    SerialNumberSetFailureEvent(variableName, ex.Message);
            }
        }

        #region IVariableManager Members


        public delegate void VariableRetrievedEventHandler(string variableName, object variableValue);
        public delegate void VariableRetrievalFailureEventHandler(string variableName, string errorString);
        public delegate void VariableSetEventHandler(string variableName, object variableValue);
        public delegate void VariableSetFailureEventHandler(string variableName, string errorString);
        #endregion
    }
}
