/*
 * Event arguments from a print-and-apply step that carry either a status text or an error message.
 */
namespace ZalraRex
{
    public class PrintAndApplyEventArgs
    {
        public string _status;
        public string _error;        
        private bool _isError;

        public PrintAndApplyEventArgs(string Status)
        {
            _isError = false;
            _status = Status;
        }

        /// <summary>
        /// Marks the arguments as an error whatever IsError holds; Status stays null.
        /// </summary>
        public PrintAndApplyEventArgs(bool IsError, string Error)
        {
            _isError = true;
            _error = Error;            
        }

        public string Status
        {
            get { return _status; }
        }

        public string Error
        {
            get { return _error; }
        }

        public bool IsError
        {
            get { return _isError; }
        }
    }
}
