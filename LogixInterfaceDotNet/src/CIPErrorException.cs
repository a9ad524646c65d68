/*
 * Carries a CIP error code with its message and looks up that code's description in the native
 * LogixInterface library on demand.
 */
using System;
using System.Runtime.InteropServices;

namespace LogixInterfaceDotNet
{
    public class CIPErrorException : Exception
    {
        [DllImport("LogixInterface.dll")]
        static extern IntPtr LI_GetErrorString(int errorCode);

        public CIPErrorException(CIPErrorCode errorCode, string errorMessage) : base(errorMessage)
        {
            ErrorCode = errorCode;
        }

        public CIPErrorCode ErrorCode
        {
            get;
            set;
        }

        public string ErrorString
        {
            get
            {
                // The enum is passed as its integer value and the native pointer is converted on
                // every read, so the text follows any later change to ErrorCode.
                return Marshal.PtrToStringAnsi(LI_GetErrorString((int)ErrorCode));
            }
        }
    }
}
