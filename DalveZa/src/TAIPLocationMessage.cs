/*
 * Turns one TAIP location text into typed fields. Parse requires three ';'-separated parts and
 * strips an optional ">" and "RLN" prefix from the first part. It then reads fixed-width fields in
 * order, each call to splitMessageByCharacterLength cutting the next field off the front. The
 * satellite count read midway decides how many SV ID and IODE pairs follow before the reserved,
 * source and age fields. Decimal fields get a point inserted at a fixed position and are parsed
 * with the invariant culture, and the source and age codes must match enum values. Any failure
 * throws an exception carrying the offending text.
 */
using System;
using System.Globalization;

namespace DalveZa {
    public class TAIPLocationMessage {
        /// <summary>
        /// Parse removes this marker from the first part only when it is present.
        /// </summary>
        public const String TAIP_MESSAGE_SOT = ">";
        public const String TAIP_MESSAGE_EOT = "<";

        /// <summary>
        /// Parse requires exactly two of these: a text with one or three separators yields 2 or 4
        /// parts and is rejected.
        /// </summary>
        public const char TAIP_MESSAGE_SEPARATOR = ';';
        public const String TAIP_MESSAGE_INDICATOR = "RLN";

        /// <summary>
        /// Instances are built by Parse; code outside the assembly cannot create them directly.
        /// </summary>
        internal TAIPLocationMessage() { }

        public static TAIPLocationMessage Parse(String message) {
            TAIPLocationMessage ret = null;

            String[] messageParts = message.Split(TAIPLocationMessage.TAIP_MESSAGE_SEPARATOR);
            if (messageParts.Length != 3)
                throw new Exception(String.Format("TAIP location message must include 2 separators: message{0}ID{1}checksum", TAIPLocationMessage.TAIP_MESSAGE_SEPARATOR, TAIPLocationMessage.TAIP_MESSAGE_SEPARATOR));
            // Only this first part is decoded into fields below.
            String workingMessage = messageParts[0];
            String messageId = messageParts[1];
            String checksum = messageParts[2];

            // the first character of a message should be the SOT, or start of message
            if (workingMessage.StartsWith(TAIPLocationMessage.TAIP_MESSAGE_SOT))
                workingMessage = workingMessage.Substring(TAIPLocationMessage.TAIP_MESSAGE_SOT.Length);

            // the second through fourth characters should be the message type
            if (workingMessage.StartsWith(TAIPLocationMessage.TAIP_MESSAGE_INDICATOR))
                workingMessage = workingMessage.Substring(TAIPLocationMessage.TAIP_MESSAGE_INDICATOR.Length);

            // at this point, our message starts directly with the GPS time of day
            if (workingMessage.Length < TAIPLocationMessage.GPS_TIME_OF_DAY_LENGTH +
                                        TAIPLocationMessage.LATITUDE_LENGTH +
                                        TAIPLocationMessage.LONGITUDE_LENGTH +
                                        TAIPLocationMessage.ALTITUDE_LENGTH +
                                        TAIPLocationMessage.HORIZONTAL_SPEED_LENGTH +
                                        TAIPLocationMessage.VERTICAL_SPEED_LENGTH +
                                        TAIPLocationMessage.HEADING_LENGTH +
                                        TAIPLocationMessage.NUMBER_OF_SVS_USED_LENGTH)
                throw new Exception("TAIP Location Message must be at least " + 
                    (TAIPLocationMessage.GPS_TIME_OF_DAY_LENGTH +
                    TAIPLocationMessage.LATITUDE_LENGTH +
                    TAIPLocationMessage.LONGITUDE_LENGTH +
                    TAIPLocationMessage.ALTITUDE_LENGTH +
                    TAIPLocationMessage.HORIZONTAL_SPEED_LENGTH +
                    TAIPLocationMessage.VERTICAL_SPEED_LENGTH +
                    TAIPLocationMessage.HEADING_LENGTH +
                    TAIPLocationMessage.NUMBER_OF_SVS_USED_LENGTH) + " characters");

            // The check above requires 8+10+11+9+4+5+4+2 = 53 characters, which covers only the
            // fields up to the satellite count. Each later cut checks its own length, so a full
            // text needs 65 + 4n characters for n satellites. Every call passes 0 because the
            // previous field has already been removed, so the call order alone fixes each field's
            // position.
            String gpsTimeOfDayString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.GPS_TIME_OF_DAY_LENGTH);
            String latitudeString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.LATITUDE_LENGTH);
            String longitudeString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.LONGITUDE_LENGTH);
            String altitudeString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.ALTITUDE_LENGTH);
            String horizontalSpeedString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.HORIZONTAL_SPEED_LENGTH);
            String verticalSpeedString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.VERTICAL_SPEED_LENGTH);
            String headingString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.HEADING_LENGTH);
            String numberOfSVsString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.NUMBER_OF_SVS_USED_LENGTH);
            int numberOfSVsUsed;
            // The count field is two characters, so it can read from 0 to 99. A field such as "-1"
            // also parses, which is why the sign check follows.
            if (!Int32.TryParse(numberOfSVsString, out numberOfSVsUsed))
                throw new Exception("TAIP location message number of SVs used is not a valid number (read " + numberOfSVsString + ")");

            if(numberOfSVsUsed < 0)
                throw new Exception(String.Format("TAIP location message number of SVs used cannot be less than 0 (read {0})", numberOfSVsUsed));

            // after this point the message is of variable length depending on how many sv's were used to get the current location info
            String[] SVIDStrings = new String[numberOfSVsUsed];
            // Each satellite takes four characters, an ID and an IODE of two each, read
            // alternately: with n = 3, twelve characters are consumed here.
            String[] IODEStrings = new String[numberOfSVsUsed];

            for (int i = 0; i < numberOfSVsUsed; i++) {
                SVIDStrings[i] = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.SV_ID_LENGTH);
                IODEStrings[i] = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.IODE_LENGTH);
            }

            // These ten characters are skipped and never parsed.
            String reservedString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.RESERVED_LENGTH);

            String gpsSourceString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.SOURCE_LENGTH);
            String ageOfDataIndicatorString = splitMessageByCharacterLength(ref workingMessage, 0, TAIPLocationMessage.AGE_OF_DATA_INDICATOR_LENGTH);

            // The inserted point turns fixed-point digits into decimals. For example, time
            // "12345678" with the point at 5 becomes "12345.678". A 10-character latitude with the
            // point after 3 characters keeps 7 decimals, as does an 11-character longitude with
            // the point after 4. Altitude keeps 2 decimals, and the speeds and heading keep 1
            // each.
            gpsTimeOfDayString = gpsTimeOfDayString.Insert(TAIPLocationMessage.GPS_TIME_OF_DAY_DECIMAL_LOCATION, ".");
            latitudeString = latitudeString.Insert(LATITUDE_DECIMAL_LOCATION, ".");
            longitudeString = longitudeString.Insert(LONGITUDE_DECIMAL_LOCATION, ".");
            altitudeString = altitudeString.Insert(ALTITUDE_DECIMAL_LOCATION, ".");
            horizontalSpeedString = horizontalSpeedString.Insert(HORIZONTAL_SPEED_DECIMAL_LOCATION, ".");
            verticalSpeedString = verticalSpeedString.Insert(VERTICAL_SPEED_DECIMAL_LOCATION, ".");
            headingString = headingString.Insert(HEADING_DECIMAL_LOCATION, ".");

            // These starting values are always replaced, because each failed TryParse below
            // throws.
            double gpsTimeOfDay = 0.0;
            double latitude = 0.0;
            double longitude = 0.0;
            double altitude = 0.0;
            double horizontalSpeed = 0.0;
            double verticalSpeed = 0.0;
            double heading = 0.0;
            int[] SVIDs = new int[numberOfSVsUsed];
            int[] IODEs = new int[numberOfSVsUsed];
            int gpsSource = 0;
            int ageOfData = 0;

            // Parsing uses the invariant culture, so the inserted "." is always read as a decimal point.
            if (!double.TryParse(gpsTimeOfDayString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out gpsTimeOfDay))
                throw new Exception("TAIP location message GPS time of day is not a valid decimal number (read: " + gpsTimeOfDayString + ")");

            // Float lets a field carry a leading sign or surrounding blanks, so a value like "
            // +45.0000000" is accepted.
            if (!double.TryParse(latitudeString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out latitude))
                throw new Exception("TAIP location message latitude is not a valid decimal number (read: " + latitudeString + ")");
            if (!double.TryParse(longitudeString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out longitude))
                throw new Exception("TAIP location message longitude is not a valid decimal number (read: " + longitudeString + ")");

            if (!double.TryParse(altitudeString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out altitude))
                throw new Exception("TAIP location message altitude is not a valid decimal number (read: " + altitudeString + ")");
            if (!double.TryParse(horizontalSpeedString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out horizontalSpeed))
                throw new Exception("TAIP location message horizontal speed is not a valid decimal number (read: " + horizontalSpeedString + ")");
            if (!double.TryParse(verticalSpeedString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out verticalSpeed))
                throw new Exception("TAIP location message vertical speed is not a valid decimal number (read: " + verticalSpeedString + ")");
            if (!double.TryParse(headingString, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out heading))
                throw new Exception("TAIP location message heading is not a valid decimal number (read: " + headingString + ")");


            // Unlike the decimal fields, these integers and the two codes below are parsed with
            // the current culture's defaults.
            for (int i = 0; i < numberOfSVsUsed; i++) {
                if (!int.TryParse(SVIDStrings[i], out SVIDs[i]))
                    throw new Exception("TAIP location message SVID is not a valid integer number (read: " + SVIDStrings[i] + ")");
                if (!int.TryParse(IODEStrings[i], out IODEs[i]))
                    throw new Exception("TAIP location message IODE is not a valid integer number (read: " + IODEStrings[i] + ")");
            }

            if (!int.TryParse(gpsSourceString, out gpsSource))
                throw new Exception("TAIP location message GPS source is not a valid integer number (read: " + gpsSourceString + ")");
            if (!int.TryParse(ageOfDataIndicatorString, out ageOfData))
                throw new Exception("TAIP location message age of data indicator is not a valid integer number (read: " + ageOfDataIndicatorString + ")");

            // Codes that parse as integers but have no enum member are rejected here: a source of
            // 4, 5 or 7, or an age above 2.
            if (!Enum.IsDefined(typeof(GPSDataSource), gpsSource))
                throw new Exception("TAIP location message GPS source is not a valid data source (read: " + gpsSourceString + ")");
            if (!Enum.IsDefined(typeof(GPSDataAge), ageOfData))
                throw new Exception("TAIP location message GPS data age is not a valid data source (read: " + ageOfDataIndicatorString + ")");

            // DataAge is what the controller acts on, and SVCount always equals the length of both
            // the SVID and IODE arrays.
            ret = new TAIPLocationMessage {
                GPSTimeOfDay = gpsTimeOfDay,
                Latitude = latitude,
                Longitude = longitude,
                Altitude = altitude,
                HorizontalSpeed = horizontalSpeed,
                VerticalSpeed = verticalSpeed,
                Heading = heading,
                SVCount = numberOfSVsUsed,
                SVID = SVIDs,
                IODE = IODEs,
                DataSource = (GPSDataSource)gpsSource,
                DataAge = (GPSDataAge)ageOfData,
            };

            return ret;
        }

        // convenience function
        private static String splitMessageByCharacterLength(ref String workingMessage, int start, int length) {
            int end = start + length;
            if (workingMessage.Length < end)
                throw new Exception(String.Format("Cannot split message \"{0}\" because it's length is less than requested ({1})", workingMessage, end));

            String ret = workingMessage.Substring(start, length);
            workingMessage = workingMessage.Substring(length);
            return ret;
        }

        // ASCII length (in characters) constants as written in TAIP specification
        // for the HNN7700
        private const int GPS_TIME_OF_DAY_LENGTH = 8;
        private const int LATITUDE_LENGTH = 10;
        private const int LONGITUDE_LENGTH = 11;
        private const int ALTITUDE_LENGTH = 9;
        private const int HORIZONTAL_SPEED_LENGTH = 4;
        private const int VERTICAL_SPEED_LENGTH = 5;
        private const int HEADING_LENGTH = 4;
        /// <summary>
        /// Two digits, so at most 99 satellites can be announced.
        /// </summary>
        private const int NUMBER_OF_SVS_USED_LENGTH = 2;
        private const int SV_ID_LENGTH = 2;
        private const int IODE_LENGTH = 2;
        private const int RESERVED_LENGTH = 10;
        private const int SOURCE_LENGTH = 1;
        private const int AGE_OF_DATA_INDICATOR_LENGTH = 1;

        // decimal placements (in characters) constants as written in TAIP specification
        // for the HNN7700
        private const int GPS_TIME_OF_DAY_DECIMAL_LOCATION = 5;
        /// <summary>
        /// Each value here is the number of characters kept before the inserted point; the
        /// remaining characters of the field become decimals.
        /// </summary>
        private const int LATITUDE_DECIMAL_LOCATION = 3;
        private const int LONGITUDE_DECIMAL_LOCATION = 4;
        private const int ALTITUDE_DECIMAL_LOCATION = 7;
        private const int HORIZONTAL_SPEED_DECIMAL_LOCATION = 3;
        private const int VERTICAL_SPEED_DECIMAL_LOCATION = 4;
        private const int HEADING_DECIMAL_LOCATION = 3;

        /// <summary>
        /// The values 4, 5 and 7 are missing, so Parse rejects those source codes.
        /// </summary>
        public enum GPSDataSource : int { GPS2D = 0, GPS3D = 1, DGPS2D = 2, DGPS3D = 3, DR = 6, DegradedDR = 8, Unknown = 9 };
        /// <summary>
        /// The controller treats Fresh as a new fix and counts NotAvailable toward a loss, while
        /// Old changes nothing.
        /// </summary>
        public enum GPSDataAge : int { NotAvailable = 0, Old = 1, Fresh = 2 };

        public double GPSTimeOfDay { get; set; }

        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public double Altitude { get; set; }
        public double HorizontalSpeed { get; set; }
        public double VerticalSpeed { get; set; }
        public double Heading { get; set; }
        public GPSDataSource DataSource { get; set; }
        public GPSDataAge DataAge { get; set; }
        public int SVCount { get; set; }
        /// <summary>
        /// SVID[i] and IODE[i] come from the same satellite entry, read in the order they appear in
        /// the text.
        /// </summary>
        public int[] SVID { get; set; }
        public int[] IODE { get; set; }
    }
}
