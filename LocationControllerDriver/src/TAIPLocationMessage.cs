using System;
using System.Globalization;
using System.Linq;

namespace LocationControllerDriver
{
    /// <summary>
    /// One parsed TAIP RLN message; fields are fixed width with implied decimal points.
    /// </summary>
    public class TAIPLocationMessage
    {
        public const string TAIP_MESSAGE_SOT = ">";
        public const string TAIP_MESSAGE_EOT = "<";
        public const char TAIP_MESSAGE_SEPARATOR = ';';
        public const string TAIP_MESSAGE_INDICATOR = "RLN";

        /// <summary>
        /// Character widths of each fixed-width field in order after the RLN indicator.
        /// </summary>
        private const int GPS_TIME_OF_DAY_LENGTH = 8;
        private const int LATITUDE_LENGTH = 10;
        private const int LONGITUDE_LENGTH = 11;
        private const int ALTITUDE_LENGTH = 9;
        private const int HORIZONTAL_SPEED_LENGTH = 4;
        private const int VERTICAL_SPEED_LENGTH = 5;
        private const int HEADING_LENGTH = 4;
        private const int NUMBER_OF_SVS_USED_LENGTH = 2;
        private const int SV_ID_LENGTH = 2;
        private const int IODE_LENGTH = 2;
        private const int RESERVED_LENGTH = 10;
        private const int SOURCE_LENGTH = 1;
        private const int AGE_OF_DATA_INDICATOR_LENGTH = 1;

        /// <summary>
        /// Index where the implied decimal point is inserted into each field string.
        /// </summary>
        private const int GPS_TIME_OF_DAY_DECIMAL_LOCATION = 5;
        private const int LATITUDE_DECIMAL_LOCATION = 3;
        private const int LONGITUDE_DECIMAL_LOCATION = 4;
        private const int ALTITUDE_DECIMAL_LOCATION = 7;
        private const int HORIZONTAL_SPEED_DECIMAL_LOCATION = 3;
        private const int VERTICAL_SPEED_DECIMAL_LOCATION = 4;
        private const int HEADING_DECIMAL_LOCATION = 3;

        public enum GPSDataSource
        {
            GPS2D = 0,
            GPS3D = 1,
            DGPS2D = 2,
            DGPS3D = 3,
            DR = 6,
            DegradedDR = 8,
            Unknown = 9
        }
        public enum GPSDataAge
        {
            NotAvailable = 0,
            Old = 1,
            Fresh = 2
        }

        //Construction handled by parsing functions
        internal TAIPLocationMessage() { }

        /// <summary>
        /// Parses a TAIP (Trimble ASCII Interface Protocol) message following the 
        /// specification in https://www.sparkfun.com/datasheets/GPS/Modules/29175-BD-GPS-Mini-Datasheet.pdf 
        /// </summary>
        /// <param name="message">The message to be parsed</param>
        /// <returns>A TAIPLocationMessage created from the provided data</returns>
        public static TAIPLocationMessage Parse(string message)
        {
            // Expected input is "sentence;ID;checksum", exactly two separators.
            TAIPLocationMessage location = null;

            string[] messageParts = message.Split(TAIP_MESSAGE_SEPARATOR);

            if (messageParts.Length != 3)
            {
                throw new Exception(string.Format("TAIP location message must include 2 separators: message{0}ID{1}checksum", TAIP_MESSAGE_SEPARATOR, TAIP_MESSAGE_SEPARATOR));
            }

            string sentence = messageParts[0];
            string ID = messageParts[1];
            // The ID and checksum are split off but not validated.
            string checksum = messageParts[2];

            //Check for combined TAIP Start of Message and TAIP Message Indicator at beginning of sentence
            if (sentence.StartsWith(TAIP_MESSAGE_SOT))
            {
                sentence = sentence.Substring(TAIP_MESSAGE_SOT.Length);
            }
            if (sentence.StartsWith(TAIP_MESSAGE_INDICATOR))
            {
                sentence = sentence.Substring(TAIP_MESSAGE_INDICATOR.Length);
            }

            //Ensure message is at least 65 characters (our best guess at the required size)
            if (sentence.Length < 65)
            {
                throw new Exception("TAIP Location Message must be at least 65 characters");
            }

            //At this point, we've verified that the data is a TAIP Survey Data (RLN) message.
            string GPSTimeOfDay = splitMessageByCharacterLength(ref sentence, 0, GPS_TIME_OF_DAY_LENGTH);

            string latitude = splitMessageByCharacterLength(ref sentence, 0, LATITUDE_LENGTH);

            string longitude = splitMessageByCharacterLength(ref sentence, 0, LONGITUDE_LENGTH);

            string altitude = splitMessageByCharacterLength(ref sentence, 0, ALTITUDE_LENGTH);

            string horizontalSpeed = splitMessageByCharacterLength(ref sentence, 0, HORIZONTAL_SPEED_LENGTH);

            string verticalSpeed = splitMessageByCharacterLength(ref sentence, 0, VERTICAL_SPEED_LENGTH);

            string heading = splitMessageByCharacterLength(ref sentence, 0, HEADING_LENGTH);

            string svsUsed = splitMessageByCharacterLength(ref sentence, 0, NUMBER_OF_SVS_USED_LENGTH);

            int numSVsUsed;

            //Check if we can parse how many SVs are used at this time
            if (!int.TryParse(svsUsed, out numSVsUsed))
            {
                throw new Exception("TAIP location message number of SVs used is not a valid number (read " + svsUsed + ")");
            }

            // Negative counts would make the array allocation below throw, so they are rejected
            // first.
            if (numSVsUsed < 0)
            {
                throw new Exception(string.Format("TAIP location message number of SVs used cannot be less than 0 (read {0})", numSVsUsed));
            }

            string[] SVIDarray = new string[numSVsUsed];
            string[] IODEarray = new string[numSVsUsed];

            // Each satellite contributes an SV ID then an IODE, two characters each.
            for (int i = 0; i < numSVsUsed; i++)
            {
                SVIDarray[i] = splitMessageByCharacterLength(ref sentence, 0, SV_ID_LENGTH);
                IODEarray[i] = splitMessageByCharacterLength(ref sentence, 0, IODE_LENGTH);
            }

            // The reserved field is read only to skip past it.
            string reserved = splitMessageByCharacterLength(ref sentence, 0, RESERVED_LENGTH);

            string dataSource = splitMessageByCharacterLength(ref sentence, 0, SOURCE_LENGTH);

            string ageOfDataIndicator = splitMessageByCharacterLength(ref sentence, 0, AGE_OF_DATA_INDICATOR_LENGTH);

            //SANITIZE
            GPSTimeOfDay = GPSTimeOfDay.Insert(GPS_TIME_OF_DAY_DECIMAL_LOCATION, ".");
            // Latitude "+123456789" becomes "+12.3456789" (12.3456789 degrees); the sign counts as
            // one of the three leading characters.
            latitude = latitude.Insert(LATITUDE_DECIMAL_LOCATION, ".");
            // Longitude "-0987654321" becomes "-098.7654321", the sign plus three degree digits
            // before the point.
            longitude = longitude.Insert(LONGITUDE_DECIMAL_LOCATION, ".");
            altitude = altitude.Insert(ALTITUDE_DECIMAL_LOCATION, ".");
            horizontalSpeed = horizontalSpeed.Insert(HORIZONTAL_SPEED_DECIMAL_LOCATION, ".");
            verticalSpeed = verticalSpeed.Insert(VERTICAL_SPEED_DECIMAL_LOCATION, ".");
            heading = heading.Insert(HEADING_DECIMAL_LOCATION, ".");

            //Check if data is a valid decimal
            double GPSTimeOfDay_d = 0;
            double latitude_d = 0;
            double longitude_d = 0;
            double altitude_d = 0;
            double horizontalSpeed_d = 0;
            double verticalSpeed_d = 0;
            double heading_d = 0;
            int[] SVID = new int[numSVsUsed];
            int[] IODE = new int[numSVsUsed];

            int dataSource_i = 0;
            int ageOfDataIndicator_i = 0;

            // Invariant culture keeps "." as the decimal separator whatever the machine's locale.
            if (!double.TryParse(GPSTimeOfDay, NumberStyles.Float, CultureInfo.InvariantCulture, out GPSTimeOfDay_d))
            {
                throw new Exception("TAIP location message GPS time of day is not a valid decimal number (read: " + GPSTimeOfDay + ")");
            }

            if (!double.TryParse(latitude, NumberStyles.Float, CultureInfo.InvariantCulture, out latitude_d))
            {
                throw new Exception("TAIP location message latitude is not a valid decimal number (read: " + latitude + ")");
            }

            if (!double.TryParse(longitude, NumberStyles.Float, CultureInfo.InvariantCulture, out longitude_d))
            {
                throw new Exception("TAIP location message longitude is not a valid decimal number (read: " + longitude + ")");
            }

            if (!double.TryParse(altitude, NumberStyles.Float, CultureInfo.InvariantCulture, out altitude_d))
            {
                throw new Exception("TAIP location message altitude is not a valid decimal number (read: " + altitude + ")");
            }

            if (!double.TryParse(horizontalSpeed, NumberStyles.Float, CultureInfo.InvariantCulture, out horizontalSpeed_d))
            {
                throw new Exception("TAIP location message horizontal speed is not a valid decimal number (read: " + horizontalSpeed + ")");
            }

            if (!double.TryParse(verticalSpeed, NumberStyles.Float, CultureInfo.InvariantCulture, out verticalSpeed_d))
            {
                throw new Exception("TAIP location message vertical speed is not a valid decimal number (read: " + verticalSpeed + ")");
            }

            if (!double.TryParse(heading, NumberStyles.Float, CultureInfo.InvariantCulture, out heading_d))
            {
                throw new Exception("TAIP location message heading is not a valid decimal number (read: " + heading + ")");
            }

            for (int i = 0; i < numSVsUsed; i++)
            {
                if (!int.TryParse(SVIDarray[i], out SVID[i]))
                {
                    throw new Exception("TAIP location message SVID is not a valid integer number (read: " + SVIDarray[i] + ")");
                }

                if (!int.TryParse(IODEarray[i], out IODE[i]))
                {
                    throw new Exception("TAIP location message IODE is not a valid integer number (read: " + IODEarray[i] + ")");
                }
            }

            //Check if data source or data age indicator is a valid number
            if (!int.TryParse(dataSource, out dataSource_i))
            {
                throw new Exception("TAIP location message GPS source is not a valid integer number (read: " + dataSource + ")");
            }

            if (!int.TryParse(ageOfDataIndicator, out ageOfDataIndicator_i))
            {
                throw new Exception("TAIP location message age of data indicator is not a valid integer number (read: " + ageOfDataIndicator + ")");
            }

            //Check if number is a valid value of the enum
            if (!Enum.IsDefined(typeof(GPSDataSource), dataSource_i))
            {
                throw new Exception("TAIP location message GPS source is not a valid data source (read: " + dataSource + ")");
            }

            if (!Enum.IsDefined(typeof(GPSDataAge), ageOfDataIndicator_i))
            {
                throw new Exception("TAIP location message GPS data age is not a valid data source (read: " + ageOfDataIndicator + ")");
            }

            // The object is built only after every field parsed, so a failure never yields a
            // partial message.
            location = new TAIPLocationMessage
            {
                GPSTimeOfDay = GPSTimeOfDay_d,
                Latitude = latitude_d,
                Longitude = longitude_d,
                Altitude = altitude_d,
                HorizontalSpeed = horizontalSpeed_d,
                VerticalSpeed = verticalSpeed_d,
                Heading = heading_d,
                SVCount = numSVsUsed,
                SVID = SVID,
                IODE = IODE,
                DataSource = (GPSDataSource)dataSource_i,
                DataAge = (GPSDataAge)ageOfDataIndicator_i
            };

            return location;
        }

        /// <summary>
        /// Split a string into first "length" of characters and the rest (changes "workingMessage")
        /// </summary>
        /// <param name="workingMessage">The string to be split (will have first arguement removed)</param>
        /// <param name="start">Character to start</param>
        /// <param name="length">The number of characters to split</param>
        /// <returns>The first "length" characters of "workingMessage;</returns>
        private static string splitMessageByCharacterLength(ref string workingMessage, int start, int length)
        {
            // Bounds are checked against start + length, but removal drops only length characters
            // from the front, so callers pass start 0.
            int end = start + length;

            if (workingMessage.Length < end)
            {
                throw new Exception(string.Format("Cannot split message \"{0}\" because it's length is less than requested ({1})", workingMessage, end));
            }

            string newString = workingMessage.Substring(start, length);

            workingMessage = workingMessage.Substring(length);

            return newString;
        }

        //PROPERTIES
        /// <summary>
        /// Gets time of day in GPS-Seconds
        /// </summary>
        public double GPSTimeOfDay { get; set; }

        /// <summary>
        /// Gets the latitude in degrees
        /// </summary>
        public double Latitude { get; set; }

        /// <summary>
        /// Gets the longitude in degrees
        /// </summary>
        public double Longitude { get; set; }

        /// <summary>
        /// Gets altitude in meters
        /// </summary>
        public double Altitude { get; set; }

        /// <summary>
        /// Gets horizontal speed in m/s
        /// </summary>
        public double HorizontalSpeed { get; set; }

        /// <summary>
        /// Gets vertical speed in m/s
        /// </summary>
        public double VerticalSpeed { get; set; }

        /// <summary>
        /// Gets heading in degrees
        /// </summary>
        public double Heading { get; set; }

        /// <summary>
        /// Data source used to calculate the current location
        /// </summary>
        public GPSDataSource DataSource { get; set; }

        /// <summary>
        /// The age of the data in this current location
        /// </summary>
        public GPSDataAge DataAge { get; set; }

        //Rest of message is not used to my knowledge at the time of writing
        /// <summary>
        /// Gets the number of satellites currently being used to calculate location
        /// </summary>
        public int SVCount { get; set; }

        /// <summary>
        /// ID of the current satellite(s) being used
        /// </summary>
        public int[] SVID { get; set; }

        /// <summary>
        /// Satellite ephemeris used to calculate location
        /// </summary>
        public int[] IODE { get; set; }
    }
}
