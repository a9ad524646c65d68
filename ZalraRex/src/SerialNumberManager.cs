/*
 * Runs serial number lookups and updates for a part number on background workers and reports each
 * outcome through events. GetSerialNumberAsync and SetSerialNumberAsync pack their arguments and
 * start a worker. The worker's DoWork handler calls the virtual GetSerialNumber or
 * SetSerialNumber, which a derived class supplies. A normal return raises the retrieved or set
 * event; an exception raises the matching failure event with its message.
 */
using System;
using System.ComponentModel;

namespace ZalraRex
{
    public abstract class SerialNumberManager : ISerialNumberManager
    {
        public delegate void SerialNumberRetrievedEventHandler(string partNumber, int serialNumber);
        public event SerialNumberRetrievedEventHandler SerialNumberRetrievedEvent;

        public delegate void SerialNumberRetrievalFailureEventHandler(string partNumber, string errorString);
        public event SerialNumberRetrievalFailureEventHandler SerialNumberRetrievalFailureEvent;

        public delegate void SerialNumberSetEventHandler(string partNumber, int serialNumber);
        public event SerialNumberSetEventHandler SerialNumberSetEvent;

        public delegate void SerialNumberSetFailureEventHandler(string partNumber, string errorString);
        public event SerialNumberSetFailureEventHandler SerialNumberSetFailureEvent;

        /// <summary>
        /// One worker per operation; RunWorkerAsync throws InvalidOperationException while that
        /// worker is still busy, so a second request of the same kind must wait for the first to
        /// finish.
        /// </summary>
        private BackgroundWorker _retrieveBackgroundWorker;
        private BackgroundWorker _setBackgroundWorker;

        public SerialNumberManager()
        {
            _retrieveBackgroundWorker = new BackgroundWorker();
            _setBackgroundWorker = new BackgroundWorker();

            _retrieveBackgroundWorker.DoWork += new DoWorkEventHandler(_retrieveSerialRunWorkerDoWork);
            _setBackgroundWorker.DoWork += new DoWorkEventHandler(_setSerialRunWorkerDoWork);
        }

        public void GetSerialNumberAsync(string partNumber)
        {
            _retrieveBackgroundWorker.RunWorkerAsync(new GetSerialNumberWorkerArgs(partNumber));
        }

        public void SetSerialNumberAsync(string partNumber, int serialNumber)
        {
            _setBackgroundWorker.RunWorkerAsync(new SetSerialNumberWorkerArgs(partNumber, serialNumber));
        }

        /// <summary>
        /// The default throws, so without an override every async lookup ends in
        /// SerialNumberRetrievalFailureEvent.
        /// </summary>
        public virtual int GetSerialNumber(string partNumber)
        {
            throw new NotImplementedException("ISerialNumberManager.GetSerialNumber()");
        }

        public virtual void SetSerialNumber(string partNumber, int serialNumber)
        {
            throw new NotImplementedException("ISerialNumberManager.SetSerialNumber()");
        }

        /// <summary>
        /// Argument carriers for RunWorkerAsync; each DoWork handler casts e.Argument back to its
        /// own type.
        /// </summary>
        private class GetSerialNumberWorkerArgs
        {
            public GetSerialNumberWorkerArgs(string partNumber)
            {
                this.PartNumber = partNumber;
            }

            public GetSerialNumberWorkerArgs() { }

            public string PartNumber
            {
                get;
                set;
            }
        }

        private class SetSerialNumberWorkerArgs
        {
            public SetSerialNumberWorkerArgs(string partNumber, int serialNumber)
            {
                this.PartNumber = partNumber;
                this.SerialNumber = serialNumber;
            }

            public SetSerialNumberWorkerArgs() { }

            public string PartNumber
            {
                get;
                set;
            }

            public int SerialNumber
            {
                get;
                set;
            }
        }


        /// <summary>
        /// Runs on a thread-pool thread, and the events are raised there rather than on the
        /// caller's thread, so subscribers that touch UI must marshal.
        /// </summary>
        private void _retrieveSerialRunWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            GetSerialNumberWorkerArgs getSerialNumberWorkerArgs = (GetSerialNumberWorkerArgs)e.Argument;
            string partNumber = getSerialNumberWorkerArgs.PartNumber;
            int serialNum = 0;

            try
            {
                // If GetSerialNumber throws, the retrieved event is skipped and the exception
                // message goes to the failure event.
                serialNum = GetSerialNumber(partNumber);

                if (SerialNumberRetrievedEvent != null)
                    SerialNumberRetrievedEvent(partNumber, serialNum);
            }
            catch (Exception ex)
            {
                // An exception thrown by a subscriber of the retrieved event is also caught here
                // and reported as a retrieval failure.
                if (SerialNumberRetrievalFailureEvent != null)
                    SerialNumberRetrievalFailureEvent(partNumber, ex.Message);
            }
        }

        /// <summary>Runs setSerialNumber async and raises the SetSerialNumberFailedEvent when done</summary>
        private void _setSerialRunWorkerDoWork(object sender, DoWorkEventArgs e)
        {

            SetSerialNumberWorkerArgs setSerialNumberWorkerArgs = (SetSerialNumberWorkerArgs)e.Argument;
            string partNumber = setSerialNumberWorkerArgs.PartNumber;
            int serialNumber = setSerialNumberWorkerArgs.SerialNumber;

            try
            {
                // Success raises SerialNumberSetEvent with the values passed in. An exception from
                // the override, or from a success subscriber, raises SerialNumberSetFailureEvent
                // instead.
                SetSerialNumber(partNumber, serialNumber);

                if (SerialNumberSetEvent != null)
                    SerialNumberSetEvent(partNumber, serialNumber);
            }
            catch (Exception ex)
            {
                if (SerialNumberSetFailureEvent != null)
                    SerialNumberSetFailureEvent(partNumber, ex.Message);
            }
        }
    }
}
