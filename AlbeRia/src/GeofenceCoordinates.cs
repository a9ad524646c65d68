/*
 * Holds a rectangular area as two float corner points, top-left and bottom-right
 * latitude/longitude. The parameterless constructor leaves all four at zero; the other sets them
 * in argument order.
 */
namespace AlbeRia
{
    public class GeofenceCoordinates
    {
        public GeofenceCoordinates()
        {
        }

        public GeofenceCoordinates(float topLeftLat, float topLeftLng, float bottomRightLat, float bottomRightLng)
        {
            this.TopLeftLatitude = topLeftLat;
            this.TopLeftLongitude = topLeftLng;
            this.BottomRightLatitude = bottomRightLat;
            this.BottomRightLongitude = bottomRightLng;
        }

        public float TopLeftLatitude { get; set; }
        public float TopLeftLongitude { get; set; }

        public float BottomRightLatitude { get; set; }
        public float BottomRightLongitude { get; set; }
    }
}
