// Stand-in for members of the maker's RenleTro.RFID.EPCglobal.TDS library (not served by any registry) that
// part 006 calls on an EPCEncoding to write a tag (LLRPControl.BuildTagWriteAccessSpec) and that the TDS
// stand-in (stubs/RenleTro/TDS) does not hold. The "full data" is the tag's EPC memory from the PC word
// on: the PC word, then the EPC words.
using System;
using System.Linq;
using RenleTro.Utility;

namespace RenleTro.RFID.EPCglobal.TDS
{
    public static class EPCEncodingForLLRP
    {
        private static EPCMemory Memory(EPCEncoding encoding) =>
            encoding as EPCMemory ?? throw new ArgumentException("not EPC memory: " + encoding, nameof(encoding));

        /// <summary>The bits of the EPC (the PC word left out).</summary>
        public static int NumBits(this EPCEncoding encoding) => Memory(encoding).GetEPCData().Length * 16;

        public static ushort[] GetFullData(this EPCEncoding encoding) =>
            new[] { Memory(encoding).ProtocolControl }.Concat(Memory(encoding).GetEPCData()).ToArray();

        public static byte[] GetFullDataAsBytes(this EPCEncoding encoding)
        {
            var writer = new ByteWriter();
            writer.Write(GetFullData(encoding));
            return writer.Data;
        }
    }
}
