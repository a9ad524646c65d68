using System.Collections.Generic;

namespace ZalraRex
{
    /// <summary>
    /// A fixed-size, thread-safe buffer, newest item first; pushing onto a full buffer drops the oldest.
    /// </summary>
    public class CircularBuffer<T>
    {
        private readonly LinkedList<T> _items = new LinkedList<T>();
        private readonly int _capacity;

        public CircularBuffer(int capacity)
        {
            _capacity = capacity;
        }

        public void PushFront(T item)
        {
            lock (_items)
            {
                _items.AddFirst(item);
                while (_items.Count > _capacity)
                    _items.RemoveLast();
            }
        }

        /// <summary>
        /// The newest item, or default when the buffer is empty.
        /// </summary>
        public T Front()
        {
            lock (_items)
            {
                return _items.Count == 0 ? default(T) : _items.First.Value;
            }
        }
    }
}
