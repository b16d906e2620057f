using System;
using System.Collections.Generic;

using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;

namespace JALBERIO.Common.Utilities.GenericsDataStructures.DataStructures
{
    /// <summary>
    /// A stack that can be visited.
    /// </summary>
    public sealed class VisitableStack<T> : Stack<T>, IVisitableCollection<T>, ICollection<T>, IComparable, IStack<T>
    {
        /// <summary>
        /// Initializes a new instance of the VisitableStack class that is empty and 
        /// has the default initial capacity.
        /// </summary>
        public VisitableStack()
        {
        }

        /// <summary>
        /// Initializes a new instance of the VisitableStack class that is empty and 
        /// has the specified initial capacity or the default initial capacity, 
        /// whichever is greater.
        /// </summary>
        ///
        /// <param name="capacity">
        /// The intial number of elements that the VisitableStack can contain.
        /// </param>
        public VisitableStack( int capacity )
            : base( capacity )
        {
        }

        /// <summary>
        /// Initializes a new instance of the VisitableStack class that contains 
        /// elements copied from the specified IEnumerable and  has sufficient 
        /// capacity to accommodate the number of elements copied.
        /// </summary>
        ///
        /// <param name="collection">
        /// The IEnumerable to copy elements from.
        /// </param>
        public VisitableStack( IEnumerable<T> collection )
            : base( collection )
        {
        }

        #region IVisitableCollection Members

        /// <summary>
        /// Accepts the specified visitor to allow it to visit elements in the stack.
        /// </summary>
        /// <param name="visitor">The visitor which will visit the elements of the stack.</param>
        public void Accept( IVisitor<T> visitor )
        {
            if ( visitor == null )
            {
                throw new ArgumentNullException( "visitor" );
            }

            // Stack enumeration runs from top to bottom, so the most recently pushed item is
            // visited first.
            Stack<T>.Enumerator it = this.GetEnumerator();

            while ( it.MoveNext() )
            {
                visitor.Visit( it.Current );

                // HasCompleted is checked after each visit, letting a visitor stop early without
                // seeing the rest.
                if ( visitor.HasCompleted )
                {
                    break;
                }
            }
        }

        #endregion

        #region IStack Members

        /// <summary>
        /// Gets a value indicating whether this instance is empty.
        /// </summary>
        /// <value>
        /// true if the stack is empty; otherwise, false.
        /// </value>
        public bool IsEmpty
        {
            get
            {
                return this.Count == 0;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is full.
        /// </summary>
        /// <value>Always returns false because Stack can't be full.</value>
        public bool IsFull
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is fixed size.
        /// </summary>
        /// <value>Always returns false since Stack can changes in size.</value>
        public bool IsFixedSize
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region ICollection Members

        /// <summary>
        /// Adds the specified item.
        /// </summary>
        /// <param name="item">The item to add.</param>
        public void Add( T item )
        {
            Push( item );
        }

        /// <summary>
        /// Removes the specified item.
        /// </summary>
        /// <param name="item">The item to remove.</param>
        /// <returns>Never returns; the item cannot be removed.</returns>
        bool ICollection<T>.Remove( T item )
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Gets a value indicating whether this instance is read only.
        /// </summary>
        /// <value>
        /// Always returns false.
        /// </value>
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IComparable Members

        /// <summary>
        /// Compares the stack to the specified object.
        /// </summary>
        /// <param name="obj">The object to compare to.</param>
        /// <returns>
        /// Returns negative value if stack is less than object,
        /// 0 if stack and object are equal 
        /// and positive value if stack is greater than object.
        /// </returns>
        public int CompareTo( object obj )
        {
            // Stacks of the same type are ordered by element count alone, so two different stacks
            // of equal size compare as 0.
            if ( ( Object )obj.GetType() == ( Object )this.GetType() )
            {
                VisitableStack<T> right = obj as VisitableStack<T>;

                // A null obj throws NullReferenceException on the type check above before reaching
                // this line.
                return this.Count.CompareTo( right.Count );
            }
            else
            {
                // Objects of other types are ordered by the ordinal-insensitive culture comparison
                // of their full type names.
                return this.GetType().FullName.CompareTo( 
                                            obj.GetType().FullName );
            }
        }

        #endregion

        #region Interface Explicit Members

        void ICollection<T>.Clear()
        {
            // This calls the inherited Stack method, because the explicit interface member is not
            // visible through this.
            this.Clear();
        }

        bool ICollection<T>.Contains(T item)
        {
            return this.Contains(item);
        }

        void ICollection<T>.CopyTo(T[] array, int arrayIndex)
        {
            this.CopyTo(array, arrayIndex);
        }

        // IStack
        void IStack<T>.Push(T item)
        {
            this.Push(item);
        }

        T IStack<T>.Pop()
        {
            return this.Pop();
        }

        T IStack<T>.Peek()
        {
            return this.Peek();
        }

        #endregion
    }
}
