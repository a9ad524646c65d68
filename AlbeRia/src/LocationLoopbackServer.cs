/*
 * Serves a fixed-format text location report through the PeriodicLoopbackServer base on port 8123
 * by default, passing an empty string as the first base argument. The report starts at position
 * 0,0, and setting Latitude or Longitude rebuilds Message from both values.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Net.Sockets;
using LocationControllerDriver;

namespace AlbeRia
{
    public class LocationLoopbackServer : PeriodicLoopbackServer
    {
        private double _latitude;
        private double _longitude;

        public LocationLoopbackServer(int port = 8123)
            : base("", port)
        {
            this.Message = LocationLoopbackServer.GenerateTAIPMessage(_latitude, _longitude);
        }

        /// <summary>
        /// Zero or positive values get an explicit "+", and negative values keep the "-" that
        /// formatting emits; e.g. latitude -12.5 gives "-125000000". Longitude has three integer
        /// digits, so 12.5 gives "0125000000".
        /// </summary>
        static private String GenerateTAIPMessage(double latitude, double longitude)
        {
            StringBuilder sb = new StringBuilder();
            String latitudeSign = "";
            if (latitude >= 0)
                latitudeSign = "+";
            String longitudeSign = "";
            if (longitude >= 0)
                longitudeSign = "+";
            // Fixed digits with the decimal point removed, for example 12.5 becomes "125000000",
            // whatever the machine's culture.
            String latitudeDigits = string.Format(CultureInfo.InvariantCulture, "{0:00.0000000}", latitude).Replace(".", "");
            String longitudeDigits = string.Format(CultureInfo.InvariantCulture, "{0:000.0000000}", longitude).Replace(".", "");
            // A position of exactly 0,0 selects a different fixed tail from any other position;
            // both tails are constant.
            if (latitude == 0 && longitude == 0)
                sb.Append(">RLN52583000" + latitudeSign + latitudeDigits + longitudeSign + longitudeDigits + "+000916010006+00000000000000000000000000000000000000000000000000000000000090;ID=0001;*4C<");
            else
                sb.Append(">RLN52583000" + latitudeSign + latitudeDigits + longitudeSign + longitudeDigits + "+000916010006+00000000100000000000000000000000000000000000000000000000000002;ID=0001;*4C<");

            return sb.ToString();
        }

        public double Latitude { get{ return _latitude;}
            set
            {
                // Each setter rebuilds the whole message from both stored values, so setting one
                // coordinate keeps the other.
                _latitude = value;
                this.Message = LocationLoopbackServer.GenerateTAIPMessage(_latitude, _longitude);
            }
        }

        public double Longitude { get { return _longitude; }
            set
            {
                _longitude = value;
                this.Message = LocationLoopbackServer.GenerateTAIPMessage(_latitude, _longitude);
            }
        }
    }
}
