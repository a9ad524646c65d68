// Stand-in for the maker's RenleTro.Utility library (not served by any registry): a bounded
// first-in first-out queue shared between threads.
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;

namespace RenleTro.Utility
{
    public class BlockingQueue<T>
    {
        private readonly Queue<T> _queue = new Queue<T>();
        private readonly int _capacity;
        private readonly ManualResetEvent _waitDequeue = new ManualResetEvent(false);

        public BlockingQueue(int capacity) { _capacity = capacity; }

        /// <summary>Signalled while the queue holds an item to dequeue.</summary>
        public WaitHandle WaitDequeue => _waitDequeue;

        public int Count { get { lock (_queue) return _queue.Count; } }

        public bool IsEmpty => Count == 0;

        public bool IsFull => Count >= _capacity;

        /// <summary>Adds an item, waiting while the queue is full.</summary>
        public void Enqueue(T item) => Enqueue(item, Timeout.Infinite);

        /// <summary>Adds the item once the queue has room, waiting at most timeoutMs; false (item dropped) if it stays full.</summary>
        public bool Enqueue(T item, int timeoutMs)
        {
            lock (_queue)
            {
                var waited = Stopwatch.StartNew();
                while (_queue.Count >= _capacity)
                {
                    int left = timeoutMs == Timeout.Infinite ? Timeout.Infinite : timeoutMs - (int)waited.ElapsedMilliseconds;
                    if (left != Timeout.Infinite && left <= 0) return false;
                    Monitor.Wait(_queue, left);
                }
                _queue.Enqueue(item);
                _waitDequeue.Set();
                Monitor.PulseAll(_queue);
                return true;
            }
        }

        /// <summary>Drops every queued item.</summary>
        public void Clear()
        {
            lock (_queue)
            {
                _queue.Clear();
                _waitDequeue.Reset();
                Monitor.PulseAll(_queue);
            }
        }

        /// <summary>Removes the oldest item, waiting while the queue is empty.</summary>
        public T Dequeue()
        {
            lock (_queue)
            {
                while (_queue.Count == 0) Monitor.Wait(_queue);
                T item = _queue.Dequeue();
                if (_queue.Count == 0) _waitDequeue.Reset();
                Monitor.PulseAll(_queue);
                return item;
            }
        }

        /// <summary>The oldest item, left in the queue; throws when the queue is empty.</summary>
        public T Peek()
        {
            lock (_queue) return _queue.Peek();
        }
    }
}
