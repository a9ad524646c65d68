/*
 * Reports a write outcome: either an error with its message or a response text, while the
 * parameterless form has neither. IsError stays false unless the error constructor is used, and
 * that constructor sets it true whatever bool is passed.
 */
namespace ZalraRex
{
    public class WriteEventArgs
    {
        #region Private Data Members
        public string _error;     // needs to be public for reflection
        private bool _isError;
        private string _response;
        #endregion

        #region Constructors


        public WriteEventArgs()
        {           
            _isError = false;
        }

        public WriteEventArgs(bool IsError, string Error)
        {
            _isError = true;
            _error = Error;
        }

        /// <summary>
        /// Leaves Error null, so a consumer that checks IsError first reads Response.
        /// </summary>
        public WriteEventArgs(string Response)
        {
            _response = Response;
        }
        #endregion

        #region Public Properties       

        public string Error
        {
            get { return _error; }
        }

        public bool IsError
        {
            get { return _isError; }
        }
       
        public string Response
        {
            get { return _response; }
        }

        #endregion
    }
}
