/*
 * Lets an indicator button fire ActionEvent; StatusUpdateAction passes subscribers a new
 * EventParams.
 */
namespace ZalraRex
{
    public class ActionStatusUpdate : StatusUpdate, IActionStatusUpdater
    {
        public event EnhancedEventHandler ActionEvent;

        public void StatusUpdateAction()
        {
            if (ActionEvent != null) { ActionEvent(new EventParams()); }
        }
    }
}
