using System;
using System.Linq;

namespace ZalraRex
{

   


    public class StatusUpdate : IStatusUpdater
    {
        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;

        /// <summary>
        /// Public field, so writing it directly raises no event.
        /// </summary>
        public string Status;
        public StatusIndicator.Colors StatusColor = StatusIndicator.Colors.None;



        public StatusUpdate()
            : base()
        {
            Status = "";
        }

        public StatusUpdate(string InitialStatus)
        {
            Status = InitialStatus;
        }

        public void RaiseStatus(string NewStatus, StatusIndicator.Colors NewColor)
        {
            Status = NewStatus;
            StatusColor = NewColor;
            if (StatusIndicatorUpdateEvent != null)
            {
                StatusIndicatorUpdateEvent(new StatusIndicatorUpdateArgs(Status, StatusColor));
            }
        }

        /// <summary>
        /// Sends None as the colour.
        /// </summary>
        public void RaiseStatus(string NewStatus)
        {
            RaiseStatus(NewStatus, StatusIndicator.Colors.None);
        }


        /// <summary>
        /// Called in the case where LabelText is supplied and not taken from the HMA Object Name.
        /// </summary>
        /// <param name="LabelText"></param>
        /// <param name="NewStatus"></param>
        /// <param name="NewColor"></param>
        public void RaiseStatus(string LabelText, string NewStatus, StatusIndicator.Colors NewColor)
        {
            Status = NewStatus;
            StatusColor = NewColor;
            if (StatusIndicatorUpdateEvent != null)
            {
                StatusIndicatorUpdateEvent(new StatusIndicatorUpdateArgs(Status, LabelText, StatusColor));
            }
        }
        
        
        /// <summary>
        /// A new args object is built on each read from the current status and colour.
        /// </summary>
        public StatusIndicatorUpdateArgs UpdateInfo
        {
            get { return new StatusIndicatorUpdateArgs(Status, StatusColor); }
                
        }
    }
}
