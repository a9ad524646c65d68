// Stand-in for members of the maker's RenleTro.Utility library (not served by any registry) that part 006
// uses: ByteWriter, which gathers 16-bit words as bytes, most significant byte first (as tag memory
// and LLRP carry them), and the BlockingQueue calls 006 makes beyond those of BlockingQueue.cs.
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;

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

    public static class BlockingQueueEx
    {
        /// <summary>Adds the item once the queue has room, waiting at most timeoutMs; false (item dropped) if it stays full.</summary>
        public static bool Enqueue<T>(this BlockingQueue<T> queue, T item, int timeoutMs)
        {
            var waited = Stopwatch.StartNew();
            while (queue.IsFull)
            {
                if (waited.ElapsedMilliseconds >= timeoutMs) return false;
                Thread.Sleep(1);
            }
            queue.Enqueue(item);
            return true;
        }

        /// <summary>Drops every queued item (for the queue's one consumer).</summary>
        public static void Clear<T>(this BlockingQueue<T> queue)
        {
            while (!queue.IsEmpty) queue.Dequeue();
        }
    }
}
