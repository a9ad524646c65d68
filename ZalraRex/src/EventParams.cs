using System;
using System.Diagnostics;

namespace ZalraRex
{
    /// <summary>
    /// Base class for EventParams sent out with event information.  Contains a string sender and a string description.
    /// Both are PRE-PROCESSED with a string.format for use
    /// </summary>
	public class EventParams : IEventArgs
    {
        /// <summary>
        /// Protected so derived constructors can set the fields directly after the parameterless
        /// base constructor runs.
        /// </summary>
        protected string _sender;
        protected string _description;
        /// <summary>
        /// Stays null unless the byte-array constructor is used.
        /// </summary>
        protected byte[] _byteData;
        protected bool _isError;

        public EventParams()
        {
            _sender = String.Empty;
            _description = String.Empty;
            _isError = false;
        }

        /// <summary>
        /// Simple Get only property to get the device with which this exception is 
        /// associated.
        /// </summary>
        public string Sender
        {
            get { return _sender; }
        }

        /// <summary>
        /// Simple Get only property to get the message describing this exception
        /// </summary>
        public string Description
        {
            get { return _description; }
        }

        /// <summary>
        /// Simple Get only property to get the byte data if applicable - else null 
        /// </summary>
        public byte[] ByteData
        {
            get { return _byteData; }
        }
        /// <summary>
        /// Simple Get get property that exposes the current value of the _isError field
        /// (true or false) as a public property - true if this is an error event args, 
        /// false otherwise
        /// </summary>
        public bool IsError
        {
            get { return _isError; }
        }


        /// <summary>
        /// Constructor optimized for ease of use and description construction
        /// </summary>
        /// <param name="Sender"></param>
        /// <param name="Description"></param>
        public EventParams
            (string Sender, string Description)
        { 
            this._sender = Sender;
            this._description = Description;
            this._isError = false;
        }
        /// <summary>
        /// A call with only a sender and description binds to the two-string constructor and is not
        /// formatted. Once arguments are passed, literal braces must be escaped. ("Conn", "To {0}",
        /// "PLC") gives "To PLC".
        /// </summary>
        public EventParams
            (string Sender, string format , params object[] prms)
        {
            this._sender = Sender;
            this._description = string.Format(format, prms);
            this._isError = false;
        }
         /// <summary>
        /// Constructor optimized for byte data reception
        /// </summary>
        /// <param name="Sender"></param>
        /// <param name="ByteData"></param>
        public EventParams
            (string Sender, byte[] ByteData)
        {
            this._sender = Sender;
            // Gives hyphen-separated hex, e.g. bytes 0x01, 0xAB give "01-AB"; a null array throws
            // ArgumentNullException. The array is stored by reference.
            this._description = BitConverter.ToString(ByteData);
            this._byteData = ByteData;
            this._isError = false;
        }

    }

   /// <summary>
    /// Base class for ErrorEventParams sent out with event information.  
    /// Constructor sets _isError = true
    /// </summary>
    public class ErrorEventArgs : EventParams , IEventArgs 
    {
        /// <summary>
        /// The parameterless base constructor runs first; these assignments then set the fields and
        /// mark the args as an error.
        /// </summary>
        public ErrorEventArgs
            (string Sender, string Description)
    { 
        this._sender = Sender;
        this._description = Description;
        this._isError = true;
    }
        public ErrorEventArgs
            (string Sender, string format , params object[] prms) : this(Sender, string.Format(format, prms))
        {
        }
    }  

    /// <summary>
    /// Same as ErrorEventArgs, but constructing it also writes an Error trace entry.
    /// </summary>
    public class TracingErrorEventArgs : EventParams , IEventArgs 
    {
        public TracingErrorEventArgs
            (string Sender, string Description)
        {
            this._sender = Sender;
            this._description = Description;
            this._isError = true;
        
            // Logged at construction, before any handler sees the args.
            new TraceEntry(Description, TraceLevel.Error , Sender);
        }
        public TracingErrorEventArgs
            (string Sender, string format , params object[] prms) : this(Sender, string.Format(format, prms))
        {
        }
    }
}
