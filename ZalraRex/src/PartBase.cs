/*
 * Holds a part's number, statuses and the test results gathered from the station it is currently
 * at. ChangeStations moves the result-event subscription to the new station. Each result raised by
 * that station is stamped with the station's number and appended to the list.
 */
using System.Collections.Generic;

namespace ZalraRex
{
    public class PartBase : IPart
    {
        protected string _partNumber;
        protected List<TestResult> _testResults;
        protected TestStatus _overallTestStatus;
        protected PartStatus _partStatus;
        
        // Public Methods
        public PartBase()
        {
            _partNumber = string.Empty;
            // A new part counts as NG until a caller sets its status.
            _overallTestStatus = TestStatus.NG;
            _partStatus = PartStatus.None;
            _testResults = new List<TestResult>();
			// Starts with a default Station, so ChangeStations always has a station to unsubscribe
			// from.
			_currentStation = new Station();
        }

        public PartBase(string PartNumber):this()
        {            
            _partNumber = PartNumber;
        }
		
		private Station _currentStation;

        /// <summary>
        /// Results already collected are kept; only results raised after the switch come from the
        /// new station.
        /// </summary>
        public virtual void ChangeStations(Station NewStation)
        {
            _currentStation.StationTestResultEvent -= new StationTestResultEventHandler(_currentStation_StationTestResultEvent);
            _currentStation = NewStation;
            _currentStation.StationTestResultEvent += new StationTestResultEventHandler(_currentStation_StationTestResultEvent);            
        }

        void _currentStation_StationTestResultEvent(IStation Station, TestResult TestResult)
        {
            // Writes onto the passed TestResult object itself before storing it.
            TestResult.StationNumber = Station.StationNumber;
            _testResults.Add(TestResult);
        }

        public string PartNumber
        {
            get { return _partNumber; }
            set { _partNumber = value; }
        }

        public TestStatus OverallTestStatus
        {
            get { return _overallTestStatus; }
            set { _overallTestStatus = value; }
        }

        public List<TestResult> TestResults
        {
            get { return _testResults; }
            // Replacing the list sends later station results into the new list.
            set { _testResults = value; }
        }

        public PartStatus PartStatus
        {
            get { return _partStatus; }
            set { _partStatus = value; }
        }
        
        public Station CurrentStation
        {
            get
            {
                return _currentStation;
            }
        }
    }
}
