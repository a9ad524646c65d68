namespace AlbeRia
{
    /// <summary>
    /// One reader antenna's settings; each setting raises AntennaSettingUpdateEvent when set, so that its
    /// owner can hand the new settings to the reader.
    /// </summary>
    public class Antenna
    {
        private int _antennaNumber;
        private double _antennaPower;
        private int _antennaSensitivity;

        public event AntennaConfigEventHandler AntennaSettingUpdateEvent;

        public Antenna(int antennaNumber, double antennaPower, int antennaSensitivity)
        {
            _antennaNumber = antennaNumber;
            _antennaPower = antennaPower;
            _antennaSensitivity = antennaSensitivity;
        }

        public int AntennaNumber
        {
            get { return _antennaNumber; }
            set { _antennaNumber = value; AntennaSettingUpdateEvent?.Invoke(this); }
        }

        /// <summary>Transmit power in dBm.</summary>
        public double AntennaPower
        {
            get { return _antennaPower; }
            set { _antennaPower = value; AntennaSettingUpdateEvent?.Invoke(this); }
        }

        /// <summary>Receive sensitivity in dB.</summary>
        public int AntennaSensitivity
        {
            get { return _antennaSensitivity; }
            set { _antennaSensitivity = value; AntennaSettingUpdateEvent?.Invoke(this); }
        }
    }
}
