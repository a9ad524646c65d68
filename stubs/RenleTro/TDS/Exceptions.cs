// Stand-in for the maker's RenleTro.RFID.EPCglobal.TDS library (not served by any registry): the errors
// raised when an EPC field or URI cannot be encoded or decoded.
using System;

namespace RenleTro.RFID.EPCglobal.TDS
{
    public class EPCFieldOutOfRangeException : ArgumentOutOfRangeException
    {
        public EPCFieldOutOfRangeException(string scheme, string field, object value, object min, object max)
            : base(field, value, $"{scheme}: {field} ({value}) is outside {min} to {max}.") { }
    }

    public class EPCFieldInvalidException : ArgumentException
    {
        public EPCFieldInvalidException(string scheme, string field, object value)
            : this(scheme, field, value, "is Invalid") { }

        public EPCFieldInvalidException(string scheme, string field, object value, string reason)
            : base($"{scheme}: {field} ({(value is byte[] b ? BitConverter.ToString(b) : value)}) {reason.Trim()}.", field) { }
    }

    public class EPCUriInvalidException : FormatException
    {
        public EPCUriInvalidException(string scheme, string uri)
            : base($"'{uri}' is not a valid {scheme} URI.") { }
    }
}
