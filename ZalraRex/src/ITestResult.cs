/*
 * Test outcome with a read-only name, status, timestamp and value, plus a settable station number.
 */
using System;

namespace ZalraRex
{
    public interface ITestResult
    {
        string TestName { get; }
        TestStatus TestStatus { get; }
        DateTime Timestamp { get; }
        object Value { get; }
        int StationNumber { get; set; }
    }
}
