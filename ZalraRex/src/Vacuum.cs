/*
 * Controls a vacuum through one output and one input. StartVacuum subscribes to the input's NowOn,
 * starts the settle timer and switches the output on. Whichever comes first, the input turning on
 * or the timer elapsing, calls CheckVacuumReached. That check stops the timer and unsubscribes,
 * then either reports failure and stops, or reports success and, for a positive vacuum time,
 * starts the run timer. When the run timer expires, it stops the vacuum and raises
 * VacuumCompleteEvent, so events are raised on the timer's thread or the input's thread.
 */
namespace ZalraRex
{
    public class Vacuum : IVacuum
    {
        protected OutputPoint _vacuumOutput;
        protected InputPoint _vacuumInput;
        protected System.Timers.Timer _vacuumTmr;
        protected System.Timers.Timer _vacuumReachLevelTmr;
        protected string _name;
        protected int _vacuumTimeMS;

        public event EnhancedEventHandler VacuumReachedEvent;
        public event EnhancedEventHandler VacuumCompleteEvent;

        #region IVacuum Members

        public Vacuum(string Name, InputPoint VacuumInput, OutputPoint VacuumOutput)
        {
            _name = Name;
            _vacuumInput = VacuumInput;
            _vacuumOutput = VacuumOutput;
            _vacuumTmr = new System.Timers.Timer();
            _vacuumTmr.Elapsed += new System.Timers.ElapsedEventHandler(_vacuumTmr_Elapsed);
            // With the three-argument constructor, no Elapsed handler is attached to this timer,
            // so only the input's NowOn leads to CheckVacuumReached.
            _vacuumReachLevelTmr = new System.Timers.Timer();
        }

        public Vacuum(string Name, InputPoint VacuumInput, OutputPoint VacuumOutput, int DelayVacuumSettleInputSwitchMS)
            :this(Name,VacuumInput,VacuumOutput)
        {
            _vacuumReachLevelTmr.Interval = (double)DelayVacuumSettleInputSwitchMS;
            _vacuumReachLevelTmr.Elapsed +=new System.Timers.ElapsedEventHandler(_vacuumReachLevelTmr_Elapsed);
        }

        void _vacuumTmr_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
             new TraceEntry("Vacuum Time Done",System.Diagnostics.TraceLevel.Info,_name);           
            // System.Timers.Timer repeats by default, but the StopVacuum call here stops it, so it
            // completes once per start. StopVacuum is virtual, so a subclass's override runs
            // before the complete event is raised.
            StopVacuum();
            if( VacuumCompleteEvent != null )
                VacuumCompleteEvent( new EventParams(_name,"Vacuum Complete"));
        }

        void _vacuumReachLevelTmr_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            CheckVacuumReached();
        }

        void _vacuumInput_NowOn()
        {
            CheckVacuumReached();
        }

        #region helper functions
        protected void CheckVacuumReached()
        {
            // Stopping the timer and detaching first means that a trigger arriving after this
            // point does not repeat the check.
            _vacuumReachLevelTmr.Stop();
            _vacuumInput.NowOn -= new UpdateIOPointState(_vacuumInput_NowOn);
            if( _vacuumInput.Off ) //if the vacuum isnt on, then its never going to be on, no point in waiting longer.
            {
                new TraceEntry("Vacuum not attained",System.Diagnostics.TraceLevel.Info,_name);
                if (VacuumReachedEvent != null) VacuumReachedEvent(new ErrorEventArgs(_name, "Vacuum Not Attained"));
                if (VacuumCompleteEvent != null) VacuumCompleteEvent(new ErrorEventArgs(_name, "Vacuum Not Attained"));
                StopVacuum(); 
                return;
            }
            new TraceEntry("Vacuum attained", System.Diagnostics.TraceLevel.Info, _name);
            if (VacuumReachedEvent != null) VacuumReachedEvent(new EventParams(_name, "Vacuum Attained"));
            if (_vacuumTimeMS > 0)
                _vacuumTmr.Start();
        }
        #endregion

        public void StartVacuum(int VacuumTimeMS)
        {
            new TraceEntry(string.Format("Starting Vacuum for: {0} MS",(VacuumTimeMS > 0 ? VacuumTimeMS.ToString() : "Infinity")),
                System.Diagnostics.TraceLevel.Info,_name);
            _vacuumTimeMS = VacuumTimeMS;
            // A time of zero or less leaves the run timer unused, so the vacuum stays on until
            // StopVacuum is called, and the log shows "Infinity".
            if( VacuumTimeMS > 0 )
               _vacuumTmr.Interval = VacuumTimeMS;
            // Subscribing before the output turns on avoids missing an input that switches on at
            // once.
            _vacuumInput.NowOn += new UpdateIOPointState(_vacuumInput_NowOn);
            _vacuumReachLevelTmr.Start();
            _vacuumOutput.TurnOn();
        }

        public void StartVacuum()
        {
            StartVacuum(0);
        }

        public bool CheckVacuum()
        {
            new TraceEntry("Checking Vacuum: " + _vacuumInput.State.ToString(),System.Diagnostics.TraceLevel.Info,_name);
            
            // Only reads the input and starts or stops nothing.
            return _vacuumInput.On;
           
        }

        public virtual void StopVacuum()
        {
            new TraceEntry("Vacuum Stopping",System.Diagnostics.TraceLevel.Info,_name);
            // Removing a handler that is not attached does nothing, so this can follow
            // CheckVacuumReached's own detach without error.
            _vacuumOutput.TurnOff();
            _vacuumReachLevelTmr.Stop();
            _vacuumInput.NowOn -= new UpdateIOPointState(_vacuumInput_NowOn);
            _vacuumTmr.Stop();
        }

       

        public string Name
        {
            get { return _name; }
        }

        public OutputPoint VacuumOutput
        {
            get { return _vacuumOutput; }
        }

        public InputPoint VacuumInput
        {
            get { return _vacuumInput; }
        }
        #endregion


        
    }
}
