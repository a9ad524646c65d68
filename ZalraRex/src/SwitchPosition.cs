/*
 * Models one named switch position. Its Selected setter stores the state and then notifies
 * StatusIndicatorUpdateEvent subscribers with freshly built update info, on every assignment, even
 * when the value is unchanged.
 */
namespace ZalraRex
{
    public class SwitchPosition : IStatusUpdater
    {
        private string _name;
        private bool _selected;

        public SwitchPosition(string PositionName)
        {
            _name = PositionName;
        }

        public bool Selected
        {
            get { return _selected; }
            set
            {
                _selected = value;
                if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(this.UpdateInfo);
            }
        }

        // IStatusUpdater - e is the event
        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;

        // IStatusUpdater - Gets the update info for the StatusIndicator
        public StatusIndicatorUpdateArgs UpdateInfo
        {
            get
            {
                // A selected position maps to "Selected" and Green, otherwise "Not Selected" and
                // Red; the position name fills the address label.
                return new StatusIndicatorUpdateArgs((_selected) ? "Selected" : "Not Selected", _name,
                          (_selected) ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Red);
            }


        }
    }
}
