// Stand-in for the maker's RenleTro.RFID.EPCglobal.TDS library (not served by any registry): the Gen2
// protocol control (PC) word. Bits 15-11 hold the EPC length in 16-bit words, bit 8 the numbering
// system toggle and bits 7-0 the AFI (the EPCglobal attribute bits when the toggle is 0).
using System;

namespace RenleTro.RFID.EPCglobal.TDS
{
    public static class Functions
    {
        public static int GetNumWordsFromPC(ushort pc) => pc >> 11;

        public static bool GetNSIToggleBitFromPC(ushort pc) => (pc & 0x0100) != 0;

        public static byte GetAFIFromPC(ushort pc) => (byte)(pc & 0xFF);

        /// <summary>16-bit words needed to hold numBits bits.</summary>
        public static int WordsForNumBits(int numBits) => (numBits + 15) / 16;

        /// <summary>PC word from the EPC length in words, the toggle bit and the AFI (UMI and XI left 0).</summary>
        public static ushort EncodeProtocolControl(int numWords, bool toggle, byte afi)
        {
            if (numWords < 0 || numWords > 31) throw new ArgumentOutOfRangeException(nameof(numWords), numWords, "The PC length field holds 0 to 31 words.");
            return (ushort)((numWords << 11) | (toggle ? 0x0100 : 0) | afi);
        }
    }
}
