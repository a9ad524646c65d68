/*
 * Abstract base that runs a StateMachine as one station. Run raises the station's Status flag,
 * attaches to the machine's completion, indicator and test-result events, and starts the machine
 * with AutoMode. Each machine event passes through an overridable On... hook to the station's own
 * event, with the station as sender. An empty station skips its machine and reports completion
 * after a one-second pause. Every completion clears IsRequired and lowers the status flag.
 */
namespace ZalraRex
{ 
    public abstract class StationBase : IStation
    {
        public event StationCompleteEventHandler StationCompleteEvent;
        public event StationStatusIndicatorEventHandler StationStatusIndicatorEvent;
        public event StationTestResultEventHandler StationTestResultEvent;

        protected string _name;
        protected bool _isRequired;
        protected bool _isEmpty;
        protected int _stationNumber;
        protected bool _isLastStation;
        protected StateMachine _stateMachine;
        protected Status _status;

        /// <summary>
        /// A null part is reported as an error completion, which also lowers the flag even though
        /// Run never raised it. The part is handed only to non-empty stations, because empty ones
        /// need not have a machine.
        /// </summary>
        public virtual void Run(IPart Part)
        {
            if( Part == null )
            {
                RaiseCompleteEvent(new ErrorEventArgs(_name, "Part is null!"));
                return;
            }

            if (!_isEmpty)
                _stateMachine.CurrentPart = Part;

            Run();
        }

        public virtual void Run()
        {
            // Requires a non-null _status. The flag raised here is lowered in RaiseCompleteEvent
            // on both the empty path and the machine path.
            _status.RaiseFlag();
            if (_isEmpty == true)
            {
                // Blocks the calling thread for one second before reporting completion.
                System.Threading.Thread.Sleep(1000);
                RaiseCompleteEvent(new EventParams(_name, "Empty Station -- Already done"));
                return;
            }

            // Handlers are removed before being added so that repeated Run calls keep one
            // subscription per event instead of stacking duplicates. Removal matches by target and
            // method.
            _stateMachine.StateMachineCompleteEvent -= new EnhancedEventHandler(_stateMachine_StateMachineCompleteEvent);
            _stateMachine.StateMachineStatusIndicatorEvent -= new StatusIndicatorUpdateEventHandler(_stateMachine_StateMachineStatusIndicatorEvent);
            _stateMachine.TestResultEvent -= new TestResultEventHandler(_stateMachine_TestResultEvent);

            _stateMachine.StateMachineCompleteEvent += new EnhancedEventHandler(_stateMachine_StateMachineCompleteEvent);
            _stateMachine.StateMachineStatusIndicatorEvent += new StatusIndicatorUpdateEventHandler(_stateMachine_StateMachineStatusIndicatorEvent);
            _stateMachine.TestResultEvent += new TestResultEventHandler(_stateMachine_TestResultEvent);
            // Completion is reported later, when the machine raises StateMachineCompleteEvent and
            // it is routed through OnStateMachineCompleteEvent.
            _stateMachine.AutoMode();
        }

        public virtual void Stop()
        {
            if (_stateMachine != null)
                _stateMachine.Stop();
        }

        private void _stateMachine_StateMachineCompleteEvent(IEventArgs e)
        {
            OnStateMachineCompleteEvent(e);
        }

        private void _stateMachine_StateMachineStatusIndicatorEvent(StatusIndicatorUpdateEventArgs e)
        {
            OnStateMachineStatusIndicatorEvent(e);
        }

        private void _stateMachine_TestResultEvent(TestResult Result)
        {
            OnTestResultEvent(Result);
        }

        /// <summary>
        /// Overridable hooks. The defaults forward each event unchanged to the station's own
        /// events.
        /// </summary>
        protected virtual void OnStateMachineCompleteEvent(IEventArgs e)
        {
            RaiseCompleteEvent(e);
        }

        protected virtual void OnStateMachineStatusIndicatorEvent(StatusIndicatorUpdateEventArgs e)
        {
            RaiseStatusIndicatorEvent(e);
        }

        protected virtual void OnTestResultEvent(TestResult Result)
        {
            RaiseTestResultEvent(Result);
        }

        protected void RaiseCompleteEvent(IEventArgs e)
        {
            _isRequired = false; //this ensures that if a station is not needed, once the station has finished, it will be marked as not needed.
            _status.LowerFlag();
            if (StationCompleteEvent != null)
                StationCompleteEvent(this, e);
        }

        protected void RaiseStatusIndicatorEvent(StatusIndicatorUpdateEventArgs e)
        {
            if (StationStatusIndicatorEvent != null)
                StationStatusIndicatorEvent(this, e);
        }

        protected void RaiseTestResultEvent(TestResult TestResult)
        {
            // TestResult.TestName is read for the trace, so a null result throws here.
            new TraceEntry(@"Raising Test Result Event: " + TestResult.TestName,
                System.Diagnostics.TraceLevel.Info, _name);
            if (StationTestResultEvent != null)
                StationTestResultEvent(this, TestResult);
        }

        public string Name
        {
            get { return _name; }
        }

        public bool IsRequired
        {
            get { return _isRequired; }
            set { _isRequired = value; }
        }

        public bool IsEmpty
        {
            get { return _isEmpty; }
        }

        public bool IsLastStation
        {
            get { return _isLastStation; }
        }

        public int StationNumber
        {
            get { return _stationNumber; }
        }

        public Status Status
        {
            get { return _status; }
        }

        public StateMachine StateMachine
        {
            get { return _stateMachine; }
        }
    }
}
