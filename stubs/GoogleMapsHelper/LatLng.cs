// Stand-in for Google.Maps.LatLng (a point of the Google Maps library): a latitude and a longitude.
using System.Globalization;

namespace Google.Maps
{
    public class LatLng
    {
        public LatLng(double latitude, double longitude)
        {
            Latitude = latitude;
            Longitude = longitude;
        }

        public double Latitude { get; }
        public double Longitude { get; }

        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0},{1}", Latitude, Longitude);
    }
}
