// Stand-in for the maker's RenleTro.RFID.EPCglobal.TDS library (not served by any registry): turns EPC
// memory, its hex form, its raw URI or a tag URI into the most specific EPCEncoding known.
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace RenleTro.RFID.EPCglobal.TDS
{
    public static class EPCEncodingFactory
    {
        private static readonly Regex HexFull = new Regex(@"^([0-9A-Fa-f]{4})\.((?:[0-9A-Fa-f]{4})+)$");
        private static readonly Regex RawUri = new Regex(@"^(?i:urn:epc:raw:)([0-9]+)\.(?:[xX]([0-9A-Fa-f]{2})\.)?[xX]([0-9A-Fa-f]+)$");

        /// <summary>A registered NonEPCTag when the toggle bit is set and one takes the data, else the raw memory.</summary>
        public static EPCEncoding Create(ushort gen2PC, ushort[] epcData)
        {
            if (epcData == null) throw new ArgumentNullException(nameof(epcData));
            EPCEncoding tag = null;
            if (Functions.GetNSIToggleBitFromPC(gen2PC)) tag = NonEPCTagFactory.Create(gen2PC, epcData);
            return tag ?? new EPCMemory(gen2PC, epcData);
        }

        public static EPCEncoding Create(EPCMemory memory)
        {
            return memory == null ? null : Create(memory.ProtocolControl, memory.GetEPCData());
        }

        /// <summary>Parses the GetHexStringFull form "PPPP.EEEE...".</summary>
        public static bool TryParseHex(string hex, out EPCEncoding encoding)
        {
            encoding = null;
            Match m = HexFull.Match(hex ?? "");
            if (!m.Success) return false;
            encoding = Create(ParseWord(m.Groups[1].Value, 0), ParseWords(m.Groups[2].Value));
            return true;
        }

        /// <summary>Parses urn:epc:raw:Length.xHex, or urn:epc:raw:Length.xAFI.xHex (toggle bit set).</summary>
        public static bool TryParseRawUri(string uri, out EPCEncoding encoding)
        {
            encoding = null;
            Match m = RawUri.Match(uri ?? "");
            if (!m.Success || !int.TryParse(m.Groups[1].Value, out int bits)) return false;
            string hex = m.Groups[3].Value;
            if (bits % 16 != 0 || hex.Length != bits / 4 || bits / 16 > 31) return false;
            bool toggle = m.Groups[2].Success;
            byte afi = toggle ? byte.Parse(m.Groups[2].Value, NumberStyles.HexNumber) : (byte)0;
            encoding = Create(Functions.EncodeProtocolControl(bits / 16, toggle, afi), ParseWords(hex));
            return true;
        }

        /// <summary>The hex form, the raw URI or a tag URI that a registered sub-factory takes.</summary>
        public static bool TryParse(string text, out EPCEncoding encoding)
        {
            if (TryParseHex(text, out encoding) || TryParseRawUri(text, out encoding)) return true;
            try { encoding = string.IsNullOrEmpty(text) ? null : NonEPCTagFactory.ParseTagEncodingUri(text); }
            catch (Exception) { encoding = null; }
            return encoding != null;
        }

        private static ushort ParseWord(string hex, int start) => ushort.Parse(hex.Substring(start, 4), NumberStyles.HexNumber);

        private static ushort[] ParseWords(string hex)
        {
            ushort[] words = new ushort[hex.Length / 4];
            for (int i = 0; i < words.Length; i++) words[i] = ParseWord(hex, i * 4);
            return words;
        }
    }
}
