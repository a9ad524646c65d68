/*
 * Holds one test outcome: name, status, timestamp, value and station number. Only the station
 * number can change after construction. The constructors chain, so every path starts from the
 * parameterless defaults and then overwrites fields. A result built with a name but no explicit
 * status is marked GO. GetValue casts the stored value to a type the caller chooses.
 */
using System;

namespace ZalraRex
{
    public class TestResult : ITestResult
    {
        protected string   _testName;
        protected TestStatus _testStatus;
        protected DateTime _timestamp;
        protected object _testResultValue;
        protected int    _stationNumber;

        public TestResult()
        {
            _testName = string.Empty;
            _testStatus = TestStatus.None;
            // new DateTime() is DateTime.MinValue, so an unset timestamp reads as year 1, not the
            // current time.
            _timestamp = new DateTime();
            // The default value is a bare object rather than null, so GetValue on a default
            // instance throws InvalidCastException for any T except object.
            _testResultValue = new object();
            _stationNumber = 0;
        }
        
        public TestResult(string TestName, object Value, DateTime Timestamp):this()
        {
            _testName = TestName;
            _testResultValue = Value;
            _timestamp = Timestamp;
            _testStatus = TestStatus.GO;
        }
        public TestResult(string TestName, object Value, DateTime Timestamp, int StationNumber) :  this(TestName, Value, Timestamp)
        {
            _stationNumber = StationNumber;
        }

        /// <summary>
        /// Chains through the three-argument constructor, which sets GO, and then replaces that
        /// with the given status.
        /// </summary>
        public TestResult(string TestName, TestStatus Status, object Value, DateTime Timestamp) : this(TestName, Value, Timestamp)
        {
            _testStatus = Status;
        }
        public TestResult(string TestName, TestStatus Status, object Value, DateTime Timestamp, int StationNumber) : this(TestName, Status, Value, Timestamp)
        {
            _stationNumber = StationNumber;
        }

        /// <summary>
        /// A direct cast, so unboxing needs the exact type: a value stored as a boxed int reads
        /// back as int, but asking for long throws InvalidCastException.
        /// </summary>
        public T GetValue<T>()
        {
            return (T)_testResultValue;
        }
        /// <summary>
        /// Name of the test
        /// </summary>
        public string TestName { get { return _testName; } }

        /// <summary>
        /// Did the test pass?
        /// </summary>
        public TestStatus TestStatus { get { return _testStatus; } }

        /// <summary>
        /// Alignment offsite test value
        /// </summary>
        public object Value { get { return _testResultValue; } }

        /// <summary>
        /// Timestamp of test result
        /// </summary>
        public DateTime Timestamp { get { return _timestamp; } }

        public int StationNumber
        {
            get { return _stationNumber; }
            set { _stationNumber = value; }
        }
    }
}
