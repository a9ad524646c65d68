/*
 * Turns the TAIP location messages of the controller given to the constructor into a GPS status
 * indicator: each message updates Status and StatusColor, then the same snapshot that UpdateInfo
 * builds on demand is pushed to StatusIndicatorUpdateEvent listeners. It starts red with "?" until
 * a fresh fix arrives, and messages whose data age is neither Fresh nor NotAvailable leave the
 * text, color and counter unchanged.
 */
using System;
using ZalraRex;
using LocationControllerDriver;
using Google.Maps;

namespace AlbeRia
{
    /// <summary>
    /// Green with the position on a live fix; turns red only after repeated NotAvailable messages.
    /// </summary>
    public class GPSStatusUpdate : IStatusUpdater
    {
        private String _addressLabelText = "GPS Location";
        public String Status = "?";
        /// <summary>
        /// Counts consecutive NotAvailable messages since the last fresh fix; a fresh fix resets
        /// it, so scattered dropouts never reach the red threshold.
        /// </summary>
        private int _gpsLostCounter = 0;
        public StatusIndicator.Colors StatusColor = StatusIndicator.Colors.RED;

        public GPSStatusUpdate(TAIPLocationController locationController)
        {
            locationController.TAIPLocationMessageReceived += locationController_TAIPLocationMessageReceived;
        }

        private void locationController_TAIPLocationMessageReceived(object sender, TAIPLocationController.TAIPLocationMessageReceivedEventArgs args)
        {
            this.RaiseStatus(args.message);
        }

        public void RaiseStatus(TAIPLocationMessage message)
        {
            if (message.DataAge == TAIPLocationMessage.GPSDataAge.Fresh)
            {
                // The text is the LatLng's string form; the previous position stays shown while
                // dropouts are still under the threshold.
                this.Status = String.Format("{0}", new LatLng(message.Latitude, message.Longitude));
                this.StatusColor = StatusIndicator.Colors.GREEN;
                _gpsLostCounter = 0;
            }
            else if (message.DataAge == TAIPLocationMessage.GPSDataAge.NotAvailable)
            {
                // Post-increment: the sixth consecutive NotAvailable message (counter 0..5) is
                // the first to show red.
                if (_gpsLostCounter++ >= 5)
                {
                    this.Status = "?";
                    this.StatusColor = StatusIndicator.Colors.RED;
                }
            }

            // Raised on every message, even when the status did not change.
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
    }
}
