/*
 * Holds a latitude and longitude stamped with the parsed message's GPS time of day and with the
 * local clock time at which FromTAIPMessage built it.
 */
using System;

namespace DalveZa {
    public class DateStampedLocation {
        public double latitude, longitude;

        public DateTime DateTimeStamp { get; set; }

        public double GPSTimeStamp { get; set; }

        public static DateStampedLocation FromTAIPMessage(TAIPLocationMessage message) {
            return new DateStampedLocation { GPSTimeStamp = message.GPSTimeOfDay, DateTimeStamp = DateTime.Now, latitude = message.Latitude, longitude = message.Longitude };
        }
    }
}
