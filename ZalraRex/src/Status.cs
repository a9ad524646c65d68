using System.Linq;
using System.Diagnostics;

namespace ZalraRex
{
    
    /// <summary>
    /// Status class provides a mechanism to read or wait for a particular status flag to be set.
    /// Ex1: Status m_OvenTargetTemp = new Status();
    /// Ex2: Status m_OvenTargetTemp = new Status(m_DyeMgr.Name+ "_OvenTargetTemp");
    /// Raise, Lower and Read using Status.Flag.
    /// Wait for Flag using a MutexWaitForEventStarter
    /// Or Alternatively: MutexWaitForEventStarter mStarter = new MutexWaitForEventStarter(new WaitCallback(waitForStart), _OvenTargetTemp);
    ///                   _OvenTargetTemp = new Status();
    ///                   _OvenTargetTemp.RaiseFlagEvent += new SignalFlagEventDelegate(mStarter.EndWaitMREventWithFlag);
    /// </summary>
    public class Status
    {
        public event SignalFlagEventDelegate RaiseFlagEvent;
        public event SignalFlagEventDelegate LowerFlagEvent;
        public event SignalFlagEventWithMessageDelegate RaiseFlagWithMessageEvent;
        private bool _flag;
        private string _message;

        /// <summary>
        /// The flag starts lowered and no events fire until it changes value.
        /// </summary>
        public Status(string Name)
        {
            _flag = false;
            this.Name = Name;
        }

        public void RaiseFlag()
        {
            Flag = true;
        }

        /// <summary>
        /// The message is stored before the flag is set, so message subscribers receive it; if the
        /// flag is already raised, nothing is raised again.
        /// </summary>
        public void RaiseFlag(string Message)
        {
            _message = Message;
            Flag = true;
        }

        public void LowerFlag()
        {
            Flag = false;
        }

        public bool Flag
        {
            get { return _flag; }
            set
            {
                // Setting the current value again does nothing but trace, so events fire only on a
                // real change.
                if (_flag != value)
                {
                    new TraceEntry(TraceLevel.Verbose, Name, "Setting Flag from: {0} to: {1}", _flag, value);
                    // The field changes before handlers run, so handlers that read Flag see the
                    // new value.
                    _flag = value;
                    if (_flag)
                    {
                        if (RaiseFlagEvent != null)
                        {
                            new TraceEntry(TraceLevel.Verbose, Name, "Calling RaiseFlagEvent");
                            RaiseFlagEvent();
                        }
                        if (RaiseFlagWithMessageEvent != null)
                        {
                            new TraceEntry(TraceLevel.Verbose, Name, "Calling RaiseFlagWithMessageEvent: " + _message);
                            RaiseFlagWithMessageEvent(_message);
                        }
                    }
                    else
                    {
                        if (LowerFlagEvent != null)
                        {
                            new TraceEntry(TraceLevel.Verbose, Name, "Calling LowerFlagEvent");
                            LowerFlagEvent();
                        }
                    }
                }
                else
                {
                    new TraceEntry(TraceLevel.Verbose, Name, "Flag already set to: {0}", _flag);
                }
            }
        }

        public string Name { get; set; }
    }

    /// <summary>
    /// StatusJoin allows multiple Status flags to be combined.
    /// </summary>
    public class StatusJoin
    {
        private string _name;
        private Status[] _statusList;
        
        /// <summary>
        /// Status flags may be added at creation.
        /// CheckStatus returns true if all Status flags have been set.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="prms"></param>
        public StatusJoin(string Name, params Status[] prms)
        {
            _name = Name;
            _statusList = prms;
        }

        /// <summary>
        /// Every flag is traced even after one is found lowered; an empty list returns true.
        /// </summary>
        public bool CheckStatus()
        {
            bool b = true;
            foreach (Status s in _statusList)
            {
                new TraceEntry(TraceLevel.Verbose, _name, "Status: {0} Flag={1}", s.Name, s.Flag);
                if (!s.Flag) {b = false;}
            }
            return b;
        }

        /// <summary>
        /// Lowering each flag fires its LowerFlagEvent if it was raised.
        /// </summary>
        public void ClearFlags()
        {
            foreach (Status s in _statusList)
            {
                s.LowerFlag();
                new TraceEntry(TraceLevel.Verbose, _name, "Clearing Status: {0} Flag={1}", s.Name, s.Flag);
            }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
    }

}
