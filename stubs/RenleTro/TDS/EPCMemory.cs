// Stand-in for the maker's RenleTro.RFID.EPCglobal.TDS library (not served by any registry): a tag's EPC
// memory (the PC word and the EPC words) and its bit fields. Bits are numbered from the last (bit 0, the
// low bit of the last word) up to NumBits - 1 (the high bit of the first word); a field is the bits
// msb down to lsb, read high bit first, and may be wider than 64 bits.
using System;
using System.Numerics;
using RenleTro.Utility;

namespace RenleTro.RFID.EPCglobal.TDS
{
    /// <summary>An EPC in one of its encodings.</summary>
    public abstract class EPCEncoding
    {
        /// <summary>The fields after the scheme name in the tag URI.</summary>
        public abstract string GetEncodingString();

        /// <summary>The tag URI.</summary>
        public abstract string GetTagUriString();

        /// <summary>"PPPP.EEEE..." : the PC word, a dot, then every EPC word, 4 hex digits each.</summary>
        public abstract string GetHexStringFull();

        public override string ToString() => GetTagUriString();
    }

    /// <summary>EPC memory of no known scheme; its URI is the raw URI.</summary>
    public class EPCMemory : EPCEncoding
    {
        protected ushort mProtocolControl;
        private ushort[] mEPCData = new ushort[0];
        private int mNumBits;

        protected EPCMemory() { }

        /// <summary>numBits of zero data under a PC with the toggle set and the given AFI.</summary>
        protected EPCMemory(int numBits, byte afi)
        {
            int words = Functions.WordsForNumBits(numBits);
            InitEPCMemory(numBits, Functions.EncodeProtocolControl(words, true, afi), new ushort[words]);
        }

        internal EPCMemory(ushort pc, ushort[] epcData)
        {
            InitEPCMemory(epcData.Length * 16, pc, epcData);
        }

        protected void InitEPCMemory(int numBits, ushort pc, ushort[] epcData)
        {
            if (epcData == null) throw new ArgumentNullException(nameof(epcData));
            if (epcData.Length != Functions.WordsForNumBits(numBits))
                throw new ArgumentException($"{epcData.Length} EPC words do not hold {numBits} bits.", nameof(epcData));
            mNumBits = numBits;
            mProtocolControl = pc;
            mEPCData = (ushort[])epcData.Clone();
        }

        public ushort ProtocolControl => mProtocolControl;

        public byte AFI => Functions.GetAFIFromPC(mProtocolControl);

        public ushort[] GetEPCData() => (ushort[])mEPCData.Clone();

        public override string GetEncodingString()
        {
            string afi = Functions.GetNSIToggleBitFromPC(mProtocolControl) ? $"x{AFI:X2}." : "";
            return $"{mNumBits}.{afi}x{ArrayEx.AsString(mEPCData, "X4")}";
        }

        /// <summary>urn:epc:raw:Length[.xAFI].xHex</summary>
        public override string GetTagUriString() => "urn:epc:raw:" + GetEncodingString();

        public override string GetHexStringFull() => $"{mProtocolControl:X4}.{ArrayEx.AsString(mEPCData, "X4")}";

        /// <summary>Orders by size, PC word, then the EPC words; Nothing first.</summary>
        public static int Compare(EPCMemory v1, EPCMemory v2)
        {
            if (ReferenceEquals(v1, v2)) return 0;
            if (v1 is null) return -1;
            if (v2 is null) return 1;
            int c = v1.mNumBits.CompareTo(v2.mNumBits);
            if (c == 0) c = v1.mProtocolControl.CompareTo(v2.mProtocolControl);
            for (int i = 0; c == 0 && i < v1.mEPCData.Length; i++) c = v1.mEPCData[i].CompareTo(v2.mEPCData[i]);
            return c;
        }

        #region Bit fields

        private string Scheme => GetType().Name;

        private void CheckBits(string name, int msb, int lsb)
        {
            if (lsb < 0 || msb < lsb || msb >= mNumBits)
                throw new ArgumentOutOfRangeException(name, $"{Scheme}: bits {msb}:{lsb} of {name} lie outside the {mNumBits}-bit EPC.");
        }

        private int WordOf(int bit, out ushort mask)
        {
            int fromTop = mNumBits - 1 - bit;
            mask = (ushort)(0x8000 >> (fromTop & 15));
            return fromTop >> 4;
        }

        private BigInteger ReadBits(string name, int msb, int lsb)
        {
            CheckBits(name, msb, lsb);
            BigInteger value = BigInteger.Zero;
            for (int bit = msb; bit >= lsb; bit--)
            {
                int word = WordOf(bit, out ushort mask);
                value = (value << 1) | ((mEPCData[word] & mask) != 0 ? BigInteger.One : BigInteger.Zero);
            }
            return value;
        }

        private void WriteBits(string name, int msb, int lsb, BigInteger value)
        {
            CheckBits(name, msb, lsb);
            if (value.Sign < 0 || value >> (msb - lsb + 1) != 0)
                throw new EPCFieldOutOfRangeException(Scheme, name, value, 0, (BigInteger.One << (msb - lsb + 1)) - 1);
            for (int bit = lsb; bit <= msb; bit++)
            {
                int word = WordOf(bit, out ushort mask);
                if (((value >> (bit - lsb)) & 1) != 0) mEPCData[word] |= mask;
                else mEPCData[word] &= (ushort)~mask;
            }
        }

        private BigInteger ReadInRange(string name, int msb, int lsb, ulong min, ulong max)
        {
            BigInteger value = ReadBits(name, msb, lsb);
            if (value < min || value > max) throw new EPCFieldOutOfRangeException(Scheme, name, value, min, max);
            return value;
        }

        protected ulong GetEPCField(string name, int msb, int lsb) => (ulong)ReadInRange(name, msb, lsb, 0, ulong.MaxValue);

        protected ulong GetEPCField(string name, int msb, int lsb, ulong min, ulong max) => (ulong)ReadInRange(name, msb, lsb, min, max);

        protected bool IsEPCFieldInRange(string name, int msb, int lsb, ulong min, ulong max)
        {
            BigInteger value = ReadBits(name, msb, lsb);
            return value >= min && value <= max;
        }

        protected void SetEPCField(string name, int msb, int lsb, ulong value) => WriteBits(name, msb, lsb, value);

        protected void SetEPCField(string name, int msb, int lsb, ulong min, ulong max, ulong value)
        {
            if (value < min || value > max) throw new EPCFieldOutOfRangeException(Scheme, name, value, min, max);
            WriteBits(name, msb, lsb, value);
        }

        /// <summary>The field cut into bitsPerChar-bit characters, high first, handed to decode.</summary>
        protected string GetEPCField(string name, int msb, int lsb, int bitsPerChar, Func<byte[], string> decode)
        {
            byte[] chars = new byte[CharCount(name, msb, lsb, bitsPerChar)];
            for (int i = 0; i < chars.Length; i++)
                chars[i] = (byte)ReadBits(name, msb - i * bitsPerChar, msb - (i + 1) * bitsPerChar + 1);
            return decode(chars);
        }

        /// <summary>The characters that encode gives, bitsPerChar bits each, written high first.</summary>
        protected void SetEPCField(string name, int msb, int lsb, int bitsPerChar, Func<string, byte[]> encode, string value)
        {
            byte[] chars = encode(value);
            if (chars == null || chars.Length != CharCount(name, msb, lsb, bitsPerChar))
                throw new EPCFieldInvalidException(Scheme, name, value, $"does not fill bits {msb}:{lsb}");
            for (int i = 0; i < chars.Length; i++)
                WriteBits(name, msb - i * bitsPerChar, msb - (i + 1) * bitsPerChar + 1, chars[i]);
        }

        private static int CharCount(string name, int msb, int lsb, int bitsPerChar)
        {
            if (bitsPerChar < 1 || bitsPerChar > 8 || (msb - lsb + 1) % bitsPerChar != 0)
                throw new ArgumentException($"Bits {msb}:{lsb} do not split into {bitsPerChar}-bit characters.", name);
            return (msb - lsb + 1) / bitsPerChar;
        }

        #endregion
    }
}
