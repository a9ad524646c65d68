/*
 * Carries the new fix and whether it is the first one since startup or since the last loss.
 */
namespace LocationControllerDriver
{
    public class LocationAcquiredEventArgs
    {
        public DateStampedLocation location;
        public bool firstAcquisition;

        public LocationAcquiredEventArgs(DateStampedLocation inLocation, bool inFirstAcquisition)
        {
            location = inLocation;
            firstAcquisition = inFirstAcquisition;
        }
    }
}
