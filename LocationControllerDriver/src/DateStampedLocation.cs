/*
 * Pairs a latitude and longitude with two timestamps: the GPS time of day from a TAIP message,
 * when there is one, and the local clock time at which the object was built.
 */
using System;

namespace LocationControllerDriver
{
    public class DateStampedLocation
    {
        public DateTime DateTimeStamp { get; set; }
        public double GPSTimeStamp { get; set; }
        public double latitude;
        public double longitude;

        /// <summary>
        /// DateTimeStamp comes from the local clock when the conversion runs, not from the message.
        /// GPSTimeStamp keeps the message's GPS time of day.
        /// </summary>
        public static DateStampedLocation FromTAIPMessage(TAIPLocationMessage message)
        {
            return new DateStampedLocation
            {
                GPSTimeStamp = message.GPSTimeOfDay,
                DateTimeStamp = DateTime.Now,
                latitude = message.Latitude,
                longitude = message.Longitude
            };
        }
    }
}
