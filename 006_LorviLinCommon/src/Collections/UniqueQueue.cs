/*
 * FIFO queue that ignores items already waiting in it. A HashSet mirrors the queued items, so
 * duplicates are dropped with a constant-time check, and an item can be queued again once it has
 * been dequeued. Both collections change together in every member, and enumeration returns items
 * in insertion order.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.Common.Collections
{
    public class UniqueQueue<T> : IReadOnlyCollection<T>
    {
        private readonly HashSet<T> _hashSet;
        private readonly Queue<T> _queue;

        public UniqueQueue()
        {
            _hashSet = new HashSet<T>();
            _queue = new Queue<T>();
        }

        public IEnumerator<T> GetEnumerator()
        {
            return _queue.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _queue.GetEnumerator();
        }

        public int Count => _hashSet.Count;

        public void EnqueueUnique(T item)
        {
            bool itemWasAdded = _hashSet.Add(item);
            if (itemWasAdded)
            {
                _queue.Enqueue(item);
            }
        }

        public void EnqueueUnique(IEnumerable<T> items)
        {
            foreach (var item in items.Distinct())
            {
                EnqueueUnique(item);
            }
        }

        public void EnqueueUnique(params T[] items)
        {
            EnqueueUnique(items.ToList());
        }

        /// <summary>
        /// Throws InvalidOperationException from Queue&lt;T&gt; when the queue is empty.
        /// </summary>
        public T Dequeue()
        {
            var item = _queue.Dequeue();
            _hashSet.Remove(item);

            return item;
        }

        /// <summary>
        /// Example: with five items queued, Dequeue(3) returns the first three and Dequeue(10)
        /// returns all five; a count of 0 returns an empty list.
        /// </summary>
        public List<T> Dequeue(int count)
        {
            if (count >= _queue.Count)
            {
                return DequeueAll();
            }

            var results = new List<T>(count);
            for (; count > 0; count--)
            {
                results.Add(Dequeue());
            }

            return results;
        }

        public List<T> DequeueAll()
        {
            var result = _queue.ToList();
            _queue.Clear();
            _hashSet.Clear();

            return result;
        }
    }
}
