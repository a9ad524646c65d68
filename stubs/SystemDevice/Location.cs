// Stand-in for System.Device.Location (the Windows location service, a host program): a started
// GeoCoordinateWatcher reports the position given to GeoCoordinateWatcher.GivenLocation (unknown
// until one is given) and stays unknown before TryStart.
namespace System.Device.Location
{
    public class GeoCoordinate
    {
        public static readonly GeoCoordinate Unknown = new GeoCoordinate(double.NaN, double.NaN);

        public GeoCoordinate(double latitude, double longitude)
        {
            Latitude = latitude;
            Longitude = longitude;
        }

        public double Latitude { get; private set; }

        public double Longitude { get; private set; }

        public bool IsUnknown
        {
            get { return double.IsNaN(Latitude) || double.IsNaN(Longitude); }
        }
    }

    public class GeoPosition<T>
    {
        public GeoPosition(T location)
        {
            Location = location;
        }

        public T Location { get; private set; }
    }

    public class GeoCoordinateWatcher : IDisposable
    {
        private bool _started;

        /// <summary>
        /// The position the location service reports; set by whoever plays the device.
        /// </summary>
        public static GeoCoordinate GivenLocation { get; set; } = GeoCoordinate.Unknown;

        public bool TryStart(bool suppressPermissionPrompt, TimeSpan timeout)
        {
            _started = true;
            return true;
        }

        public void Stop()
        {
            _started = false;
        }

        public void Dispose()
        {
            Stop();
        }

        public GeoPosition<GeoCoordinate> Position
        {
            get { return new GeoPosition<GeoCoordinate>(_started ? GivenLocation : GeoCoordinate.Unknown); }
        }
    }
}
