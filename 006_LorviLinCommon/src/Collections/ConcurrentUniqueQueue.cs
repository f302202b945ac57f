/*
 * Thread-safe wrapper around UniqueQueue. Every member takes the same private lock, so a batch
 * enqueue or a multi-item dequeue happens as one atomic step relative to other threads.
 * Enumeration is not exposed, so callers never see the inner queue outside the lock.
 */
using System.Collections.Generic;

namespace LorviLin.Common.Collections
{
    public class ConcurrentUniqueQueue<T>
    {
        private readonly UniqueQueue<T> _uniqueQueue = new UniqueQueue<T>();
        private readonly object _lock = new object();

        public int Count
        {
            get
            {
                lock (_lock)
                {
                    return _uniqueQueue.Count;
                }
            }
        }

        public void EnqueueUnique(T item)
        {
            lock (_lock)
            {
                _uniqueQueue.EnqueueUnique(item);
            }
        }

        public void EnqueueUnique(IEnumerable<T> items)
        {
            lock (_lock)
            {
                _uniqueQueue.EnqueueUnique(items);
            }
        }

        public void EnqueueUnique(params T[] items)
        {
            lock (_lock)
            {
                _uniqueQueue.EnqueueUnique(items);
            }
        }

        public T Dequeue()
        {
            lock (_lock)
            {
                return _uniqueQueue.Dequeue();
            }
        }

        /// <summary>
        /// The count check and the dequeues run under one lock, so no other thread can remove items
        /// between them.
        /// </summary>
        public List<T> Dequeue(int count)
        {
            lock (_lock)
            {
                return _uniqueQueue.Dequeue(count);
            }
        }

        public List<T> DequeueAll()
        {
            lock (_lock)
            {
                return _uniqueQueue.DequeueAll();
            }
        }
    }
}
