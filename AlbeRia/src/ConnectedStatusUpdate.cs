/*
 * Turns a connected flag into a status text and colour, keeps them with the last address label,
 * and pushes all three to subscribers of StatusIndicatorUpdateEvent. UpdateInfo rebuilds the same
 * arguments on demand, so a late reader sees the current state.
 */
using ZalraRex;
using System;

namespace AlbeRia
{
    public class ConnectedStatusUpdate : IStatusUpdater
    {
        private String _addressLabelText;

        public void RaiseStatus(Boolean newStatus, String addressLabelText)
        {
            _addressLabelText = addressLabelText;
            this.Status = newStatus ? "On-Line" : "Off-Line";
            this.StatusColor = newStatus ? StatusIndicator.Colors.GREEN : StatusIndicator.Colors.RED;
            // All fields are set before the event fires, so a handler that reads UpdateInfo gets
            // the new values.
            if (this.StatusIndicatorUpdateEvent != null)
                this.StatusIndicatorUpdateEvent(new StatusIndicatorUpdateArgs(this.Status, _addressLabelText, this.StatusColor));
        }

        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;

        public StatusIndicatorUpdateArgs UpdateInfo
        {
            get
            {
                return new StatusIndicatorUpdateArgs(this.Status, _addressLabelText, this.StatusColor);
            }
        }

        /// <summary>
        /// Starts as Off-Line and red until the first RaiseStatus; the address label stays null
        /// until then.
        /// </summary>
        public String Status = "Off-Line";
        public StatusIndicator.Colors StatusColor = StatusIndicator.Colors.RED;

        public ConnectedStatusUpdate()
        {
        }
    }
}
