#region Using Directives
using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;
#endregion
namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    /// <summary>
    /// Visitable FIFO collection of objects.
    /// </summary>
    /// <typeparam name="T">Type of objects in the queue</typeparam>
    public sealed class VisitableQueue<T> : Queue<T>, IQueue<T>, IVisitableCollection<T>
    {
        /// <summary>
        /// Constructs empty queue.
        /// </summary>
        public VisitableQueue() 
            : base()
        {
        }

        /// <summary>
        /// Constructs empty queue with the given initial capacity.
        /// </summary>
        /// <param name="capacity">Initial capacity</param>
        public VisitableQueue(int capacity)
            : base(capacity)
        {
        }

        /// <summary>
        /// Constructs queue with elements from the given collection.
        /// </summary>
        /// <param name="collection">Collection to be copied from.</param>
        public VisitableQueue(IEnumerable<T> collection)
            : base(collection)
        {
        }
        #region IVisitableCollection<T> Members
        /// <summary>
        /// Accepts visits from iterator.
        /// </summary>
        /// <param name="visitor">Visitor object.</param>
        /// <remarks>Pre:  visitor != null.</remarks>
        public void Accept(IVisitor<T> visitor)
        {
            if (null == visitor)
            {
                throw new ArgumentNullException("visitor");

            }

            // Iterate over the queue.
            Enumerator enumerator = GetEnumerator();
            // Uses the Queue<T> struct enumerator directly, so the walk is front to back in FIFO
            // order and changing the queue inside Visit makes MoveNext throw
            // InvalidOperationException.
            while (enumerator.MoveNext())
            {
                visitor.Visit(enumerator.Current);

                // verify if iterator has completed its job
                if (true == visitor.HasCompleted)
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Get flag whether collection is fixed size (true) of growing(false).
        /// </summary>
        public bool IsFixedSize
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets flag indicating whether the collection is empty.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // Goes by base.Count, so it always agrees with what Enqueue and Dequeue have done.
                return (0 == base.Count);
            }
        }

        /// <summary>
        /// Gets flag indicating whether the collection is full.
        /// </summary>
        public bool IsFull
        {
            get
            {
                return false;
            }
        }
        #endregion

        #region IComparable Members
        /// <summary>
        /// Compares current queue with another object.
        /// </summary>
        /// <param name="obj">Object to be compared with.</param>
        /// <returns>
        /// Zero if queues are equal, negative value if current object is less than an input and
        /// positive value otherwise.
        /// </returns>
        /// <remarks>Pre: obj != null, Obj is of the same type.</remarks>
        public int CompareTo(object obj)
        {
            // make sure the types are the same
            if (obj.GetType() == this.GetType())
            {
                // The GetType match makes this cast succeed. Queues of the same type are ordered
                // only by element count, so two queues of equal length with different contents
                // compare as 0.
                VisitableQueue<T> queue = obj as VisitableQueue<T>;
                return this.Count.CompareTo(queue.Count);
            }
            // Different types are ordered by full type name. A null obj throws
            // NullReferenceException at the GetType call above, not ArgumentNullException.
            return this.GetType().FullName.CompareTo(obj.GetType().FullName);

        }

        #endregion

        #region ICountable<T> Members
        /// <summary>
        /// Adds an item to the end of the queue
        /// </summary>
        /// <param name="item">item to be added</param>
        public void Add(T item)
        {
            // Add is a synonym for Enqueue, so items added through ICollection<T> join the tail
            // like any other.
            Enqueue(item);
        }

        /// <summary>
        /// Gets flag indicating whether the collection is read only.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }
        #endregion
        #region Operations disabled from the public
        bool ICollection<T>.Remove(T item)
        {
            // A queue only removes from the front, so removing an arbitrary item through
            // ICollection<T> is refused; use Dequeue instead.
            throw new NotSupportedException();
        }

        /// <summary>
        /// These explicit implementations forward to the Queue&lt;T&gt; base methods, so callers
        /// holding IQueue&lt;T&gt; or ICollection&lt;T&gt; see the same FIFO behaviour.
        /// </summary>
        void IQueue<T>.Enqueue(T item)
        {
            Enqueue(item);
        }
        T IQueue<T>.Dequeue()
        {
            return Dequeue();
        }
        T IQueue<T>.Peek()
        {
            return Peek();
        }
        void ICollection<T>.Clear()
        {
            Clear();
        }
        bool ICollection<T>.Contains(T item)
        {
            return Contains(item);
        }
        void ICollection<T>.CopyTo(T[] array, int arrayIndex)
        {
            CopyTo(array, arrayIndex);
        }
        #endregion
    }
}
