namespace ZalraRex
{
    /// <summary>
    /// Class that is thrown when a calling party provides invalid paramters to an object during its call.
    /// It inherits from TraceException and provides a formatted pre-defined message that can always be found
    /// </summary>
    public class TraceInvalidArgumentException : TraceException
    {
        /// <summary>
        /// Values are kept as strings; both bounds stay empty when the three-argument constructor
        /// is used.
        /// </summary>
        public string ParameterName;
        public string ActualValue;
        public string ValidUpperBound = string.Empty;
        public string ValidLowerBound = string.Empty;

        public TraceInvalidArgumentException(string device, string parameterName, string actualValue) 
            : base(device, "The value (" + actualValue + ") for parameter '" + parameterName + "' is invalid.")
        {
            ParameterName = parameterName;
            ActualValue = actualValue;
        }
        /// <summary>
        /// Lower bound comes before upper. For device "Axis", parameter "speed", value "12" and
        /// bounds "0" and "10", the message is "The value (12) for parameter 'speed' is invalid.
        /// Values (0 through 10) are valid."
        /// </summary>
        public TraceInvalidArgumentException(string device, string parameterName, string actualValue, string validLowerBound, string validUpperBound)
            : base(device, "The value (" + actualValue + ") for parameter '" + parameterName + "' is invalid.  Values ("+ validLowerBound +" through "+ validUpperBound +") are valid.")
        {
            ParameterName = parameterName;
            ActualValue = actualValue;
            ValidUpperBound = validUpperBound;
            ValidLowerBound = validLowerBound;
        }
    }
}
