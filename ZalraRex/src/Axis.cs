/*
 * Tracks whether a named axis is homed and tells subscribers when that flag changes, raising the
 * event on a thread-pool thread rather than the caller's.
 */
namespace ZalraRex
{   
    public class Axis
    {
        private string _name;
		private bool _isHomed;        

        public event AxisHomedEventHandler AxisHomedEvent;        
        
        public Axis(string Name)
        {   
            _name = Name;
			_isHomed = false;
        }

        private void SendHomedEvent()
        {
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(WorkerSendHomedEvent));
        }

        private void WorkerSendHomedEvent(object data)
        {
            // With no subscribers, the queued work item does nothing.
            if (AxisHomedEvent != null)
            {
                AxisHomedEvent(this);
            }
        }

        public string Name { get { return _name; } }	

        public bool IsHomed 
        { 
            get { return _isHomed; } 
            set 
            {
                //fire if a change has occured
                if (_isHomed != value)
                {
                    SendHomedEvent();
                }
                _isHomed = value; 
            } 
        }
    }
}
