using System;

namespace ZalraRex
{
    // Class that stores the params that are passed for a status update.
    public class StatusIndicatorUpdateArgs : EventArgs
    {
        /// <summary>
        /// The three fields are set only by the constructors and exposed read-only, so an args
        /// instance cannot change after it is raised.
        /// </summary>
        private string _ButtonText;
        private string _LabelText;
        private StatusIndicator.Colors _color;

        // Button Label Text Property
        public String ButtonLabelText
        {

            get
            {
                return _ButtonText;
            }
        }

        // Address Label Text Property
        public String AddressLabelText
        {

            get
            {
                return _LabelText;
            }
        }

        // Color Property
        public StatusIndicator.Colors Color
        {
            get
            {
                return _color;
            }
        }

        // Constructor for a StatusIndicatorUpdateArgs (SIUA), takes 3 params
        // ButtonLabelText, AddressLabelText, and indicator color
        public StatusIndicatorUpdateArgs(string ButtonLabelText, string AddressLabelText,
                                    StatusIndicator.Colors Color)
        {
            // In SwitchPosition, ButtonLabelText carries "Selected" or "Not Selected" and
            // AddressLabelText carries the position name.
            _ButtonText = ButtonLabelText;
            _LabelText = AddressLabelText;
            _color = Color;
        }

        // 2nd Constructor for SIUA, takes 2 params, just ButtonLabelText and 
        // indicator color, the address label is set to String.Empty
        public StatusIndicatorUpdateArgs(string ButtonLabelText, StatusIndicator.Colors Color)
        {
            _ButtonText = ButtonLabelText;
            // Empty rather than null, so a handler can show this text without a null check.
            _LabelText = String.Empty;
            _color = Color;
        }



    }


}
