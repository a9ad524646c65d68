/*
 * Carries an integer error code, a message and the exception that caused it, so TagManagerBase can
 * pass all three to ExceptionEvent handlers as one object.
 */
using System;

namespace ZalraRex
{
    public class ExceptionInfo
    {
        public int ErrorCode { get; set; }
        public string ErrorString { get; set; }
        public Exception RaisedException { get; set; }


        public ExceptionInfo() 
        {
        }
        public ExceptionInfo(int errorCode, string errorString, Exception raisedException)
            : this()
        {
            ErrorCode = errorCode;
            ErrorString = errorString;
            RaisedException = raisedException;
        }
    }
}
