using System;
using System.Diagnostics;

namespace ZalraRex
{
    /// <summary>
    /// 
    /// Exceptoin class that allows us to trace and log exceptions.
    /// Provides two constructors for ease of use:
    /// TraceException (System.Type caller, string device, string message)  - will constrcut and set the source of the call to be the class in the Type parameter and the device in the string parameter
    /// TracException (string device, string message) - will trace with TraceEntry itself as the caller
    /// </summary>
    public class TraceException : Exception
    {
        /// <summary>
        /// Constructing the exception writes an Error trace entry at once, whether or not it is
        /// thrown. The logged text has an "Error: " prefix; Message does not.
        /// </summary>
        public TraceException(Type caller, string device, string message) : base(message)
        {
            new TraceEntry("Error: " + message, TraceLevel.Error, caller, device);
        }

        public TraceException(string device, string message) : base(message)
        {
            new TraceEntry("Error: " + message, TraceLevel.Error, device);
        }
        /// <summary>
        /// The format is applied before the base constructor runs; a bad format throws
        /// FormatException from here.
        /// </summary>
        public TraceException(string device, string format, params object[] prms) : this(device, string.Format(format, prms))
        {
        }

        /// <summary>
        /// extraDebugMessage goes only into the trace entry, not Message, and is appended without a
        /// separator.
        /// </summary>
        public TraceException(Type caller, string device, string message, string extraDebugMessage) : base(message) 
        {
            new TraceEntry("Error: " + message + extraDebugMessage , TraceLevel.Error, caller, device);
        }
    }
}
