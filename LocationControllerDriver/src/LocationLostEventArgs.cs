/*
 * Carries the fix that was current when OnLocationLost cleared it.
 */
namespace LocationControllerDriver
{
    public class LocationLostEventArgs
    {
        public DateStampedLocation lastKnownLocation;

        public LocationLostEventArgs(DateStampedLocation inLastKnownLocation)
        {
            lastKnownLocation = inLastKnownLocation;
        }
    }
}
