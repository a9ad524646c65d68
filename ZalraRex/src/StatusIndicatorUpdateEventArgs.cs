/*
 * Event arguments describing an update to a status indicator: its description, status text, color
 * and display options. The constructors differ only in which options they set, and each option
 * they omit starts as false.
 */
using System;

namespace ZalraRex
{
    public class StatusIndicatorUpdateEventArgs
    {
        private bool _useBackgroundColors;
        private bool _useBigColors;
        private string _indicatorDescription;
        private string _indicatorStatus;
        private StatusIndicator.Colors _indicatorColor;

        public StatusIndicatorUpdateEventArgs(string Description, string Status, StatusIndicator.Colors Color)
        {
            _indicatorColor = Color;
            _indicatorDescription = Description;
            _indicatorStatus = Status;
            _useBigColors = false;
            _useBackgroundColors = false;
        }

        /// <summary>
        /// Same as the three-argument form plus the big-colors option.
        /// </summary>
        public StatusIndicatorUpdateEventArgs(string Description, string Status, StatusIndicator.Colors Color, bool UseBigColors)
        {
            _indicatorColor = Color;
            _indicatorDescription = Description;
            _indicatorStatus = Status;
            _useBigColors = UseBigColors;
            _useBackgroundColors = false;
        }

        /// <summary>
        /// Chains to the four-argument constructor, which sets background colors to false, then
        /// overrides that value.
        /// </summary>
        public StatusIndicatorUpdateEventArgs(string Description, string Status, StatusIndicator.Colors Color, bool UseBigColors, bool UseBackgroundColors)
            : this(Description, Status, Color, UseBigColors)
        {
            _useBackgroundColors = UseBackgroundColors;
        }

        public bool UseBackgroundColors
        {
            get { return _useBackgroundColors; }
            set { _useBackgroundColors = value; }
        }
        public bool UseBigColors
        {
            get { return _useBigColors; }
            set { _useBigColors = value; }
        }

        public string IndicatorDescription
        {
            get { return _indicatorDescription; }
            set { _indicatorDescription = value; }
        }
        public string IndicatorStatus
        {
            get { return _indicatorStatus; }
            set { _indicatorStatus = value; }
        }
        public StatusIndicator.Colors IndicatorColor
        {
            get { return _indicatorColor; }
            set { _indicatorColor = value; }
        }

        /// <summary>
        /// No constructor sets it, so it is false unless assigned afterwards.
        /// </summary>
        public Boolean PushToTop { get; set; }
    }
}
