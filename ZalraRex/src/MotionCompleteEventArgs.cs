/*
 * Describes the outcome of a motion for the axis named by Sender. Every other constructor chains
 * to the Sender-only one, which starts with no error and no position update. Each then sets an
 * error flag, an error text that also forces IsError to true, or a new position.
 */
using System;

namespace ZalraRex
{
    public class MotionCompleteEventArgs
    {
        /// <summary>
        /// This field is public and stays null unless the error-description constructor is used.
        /// </summary>
        public string _errorText;
        private bool _isError;
        private Double _positionUpdate;
        private bool _isPositionUpdated;
        private string _sender;

        public MotionCompleteEventArgs(string Sender)
        {
            _isError = false;
            _isPositionUpdated = false;
            _sender = Sender;
        }
        public MotionCompleteEventArgs(string Sender, bool IsError): this(Sender)
        {
            _isError = IsError;
        }

        public MotionCompleteEventArgs(string Sender, string ErrorDescription) : this(Sender)
        {
            _isError = true;
            _errorText = ErrorDescription;
        }

        /// <summary>
        /// PositionUpdate means something only when IsPositionUpdated is true; in every other case
        /// it stays 0.
        /// </summary>
        public MotionCompleteEventArgs(string Sender, Double Position) : this(Sender)
        {
            _isPositionUpdated = true;
            _positionUpdate = Position;
        }

        public string ErrorDescription
        {
            get { return _errorText; }
        }

        public bool IsError
        {
            get { return _isError; }
        }

        public Double PositionUpdate
        {
            get { return _positionUpdate; }
        }

        public bool IsPositionUpdated
        {
            get { return _isPositionUpdated; }
        }

        public string Sender
        {
            get { return _sender; }
        }
    }
}
