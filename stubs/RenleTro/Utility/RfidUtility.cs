// Stand-in for members of the maker's RenleTro.Utility library (not served by any registry) that part 006
// uses: ByteWriter, which gathers 16-bit words as bytes, most significant byte first (as tag memory
// and LLRP carry them).
using System.Collections.Generic;
using System.IO;

namespace RenleTro.Utility
{
    public class ByteWriter
    {
        private readonly MemoryStream _data = new MemoryStream();

        public void Write(IEnumerable<ushort> words)
        {
            foreach (ushort w in words)
            {
                _data.WriteByte((byte)(w >> 8));
                _data.WriteByte((byte)w);
            }
        }

        public byte[] Data => _data.ToArray();
    }
}
