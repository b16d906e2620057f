using System;
using System.Collections.Generic;
using System.Text;
using System.Reflection;


namespace JALBERIO.Common.Collections
{
    /// <summary>
    /// Set generic. Stock pas doublons
    /// </summary>
    [Serializable()]
    public class GenericSet<T> :
            IList<T>,
            ICollection<T>,
            IEnumerable<T>, System.Collections.IEnumerable,
            ICloneable
    {
        /// <summary>
        /// The list that is encapsulated by the Set
        /// </summary>
        private List<T> InnerSet;
        /// <summary>
        /// Delegate envoyé lors de l'ajout d'un element dans le set
        /// </summary>
        public event EventHandler Added;
        /// <summary>
        /// elegate envoyé lors du retrait d'un element dans le set
        /// </summary>
        public event EventHandler Removed;
        /// <summary>
        /// Delegate envoyé lors de tout changement sur le set
        /// </summary>
        public event EventHandler Changed;
        /// <summary>
        /// Delegate envoyé avant l'ajout d'un element dans le set (permet d'annuler l'ajout)
        /// </summary>
        public event EventHandler Adding;
        /// <summary>
        /// Delegate envoyé avant le retrait d'un element dans le set (permet d'annuler le retrait)
        /// </summary>
        public event EventHandler Removing;

        /// <summary>
        /// While true, the On* helpers raise nothing and report no cancel, so Adding and Removing
        /// handlers cannot veto changes.
        /// </summary>
        protected bool _freezed = false;
        /// <summary>
        /// Permet de bloque l'envoi des evenements lors des changement dans le set
        /// </summary>
        public void FreezeEvents()
        {
            _freezed = true;
        }
        /// <summary>
        /// Permet de débloquer l'envoi des evenements lors des changement dans le set
        /// </summary>
        public void UnFreezeEvents()
        {
            _freezed = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GenericSet&lt;T&gt;"/> class.
        /// </summary>
        public GenericSet()
        {
            // Every constructor must create InnerSet, because all members use it without a null
            // check.
            InnerSet = new List<T>();
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="GenericSet&lt;T&gt;"/> class.
        /// </summary>
        /// <param name="collection">The collection.</param>
        public GenericSet(IEnumerable<T> collection)
        {
            InnerSet = new List<T>();
            // Items go through Add, so null entries and duplicates in the source are dropped and
            // Adding may cancel each one.
            foreach (T item in collection)
            {
                this.Add(item);
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="GenericSet&lt;T&gt;"/> class.
        /// </summary>
        /// <param name="capacity">The capacity.</param>
        public GenericSet(int capacity)
        {
            // Capacity only presizes the list; the set still starts empty.
            InnerSet = new List<T>(capacity);
        }

        /// <summary>
        /// Cherche un élément dans le set
        /// </summary>
        /// <param name="match">The match.</param>
        /// <returns></returns>
        public T Find(Predicate<T> match)
        {
            return this.InnerSet.Find(match);
        }

        /// <summary>
        /// Retourne tous les éléments du set qui satisfont la condition
        /// </summary>
        /// <param name="match">The match.</param>
        /// <returns></returns>
        public GenericSet<T> FindAll(Predicate<T> match)
        {
            // Going through the copying constructor re-raises nothing on this set, but the new
            // set's Adding events cannot fire because no handler is attached yet.
            return new GenericSet<T>(this.InnerSet.FindAll(match));
        }

        /// <summary>
        /// Retourne l'index du premier element du set qui satisfait la condition
        /// </summary>
        /// <param name="match">The match.</param>
        /// <returns></returns>
        public int FindIndex(Predicate<T> match)
        {
            return this.InnerSet.FindIndex(match);
        }

        /// <summary>
        /// Retourne les elements du Set, dont la propriété (par reflection) propertyName est egal a value
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        public GenericSet<T> FindElements(string propertyName,object value)
        {
            GenericSet<T> toReturn = new GenericSet<T>();

            // A value of -1 means no public property of T matched, and the result is then an empty
            // set rather than an exception.
            int propertyIndex = -1;
            Type myType = typeof(T);
            PropertyInfo[] properties = myType.GetProperties();
            for (int i = 0; i < properties.Length; i++)
            {
                // The property name is matched ignoring case, and the first match in GetProperties
                // order wins.
                if (propertyName.Equals(properties[i].Name, StringComparison.InvariantCultureIgnoreCase))
                {
                    propertyIndex = i;
                    break;
                }
            }

            if (propertyIndex > -1)
            {
                foreach (T element in this.InnerSet)
                {
                    object propertyValue = properties[propertyIndex].GetValue(element, null);
                    // object.Equals handles a null property value and null search value, so null
                    // matches null.
                    if (object.Equals(propertyValue, value))
                        toReturn.Add(element);
                }
            }

            return toReturn;
        }

        /// <summary>
        /// Cherche le premier element du set dont la valeur de la propriété propertyName est egal a value
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        public T FindFirstElement(string propertyName, object value)
        {
            // When nothing matches, default(T) is returned, which is null for reference types and
            // cannot be told apart from a miss.
            T toReturn=default(T);

            int propertyIndex = -1;
            Type myType = typeof(T);
            PropertyInfo[] properties = myType.GetProperties();
            for (int i = 0; i < properties.Length; i++)
            {
                if (propertyName.Equals(properties[i].Name, StringComparison.InvariantCultureIgnoreCase))
                {
                    propertyIndex = i;
                    break;
                }
            }

            if (propertyIndex > -1)
            {
                foreach (T element in this.InnerSet)
                {
                    object propertyValue = properties[propertyIndex].GetValue(element, null);
                    if (object.Equals(propertyValue, value))
                    {
                        toReturn = element;
                        break;
                    }
                }
            }

            return toReturn;
        }

        /// <summary>
        /// Monte un element au dessus
        /// </summary>
        /// <param name="item">The item.</param>
        public void MoveItemUp(T item)
        {
            // Moves bypass OnAdding and OnRemoving, so reordering raises no events and cannot be
            // cancelled.
            if (InnerSet.Contains(item))
            {
                int itemIndex=InnerSet.IndexOf(item);
                if (itemIndex >0)
                {
                    this.InnerSet.RemoveAt(itemIndex);
                    this.InnerSet.Insert(itemIndex - 1, item);
                }
            }
        }
        /// <summary>
        /// Descend un élément en dessous du Set
        /// </summary>
        /// <param name="item">The item.</param>
        public void MoveItemDown(T item)
        {
            if (InnerSet.Contains(item))
            {
                int itemIndex = InnerSet.IndexOf(item);
                // The last item stays in place, and an item at index 2 of 3 is not moved.
                if (itemIndex < this.Count-1)
                {
                    this.InnerSet.RemoveAt(itemIndex);
                    this.InnerSet.Insert(itemIndex + 1, item);
                }
            }
        }

        /// <summary>
        /// Clones the specified mode.
        /// </summary>
        /// <param name="mode">The mode.</param>
        /// <returns></returns>
        public GenericSet<T> Clone(CloningMode mode)
        {
            GenericSet<T> toReturn = null;
            switch (mode)
            {
                case CloningMode.Deep:
                    // Deep cloning throws InvalidOperationException as soon as one element is not
                    // ICloneable.
                    toReturn = (GenericSet<T>)this.Clone();
                    break;
                case CloningMode.Shallow:
                    toReturn = this.shallowClone();
                    break;
            }
            return toReturn;
        }

        #region IList<T> Members

        /// <summary>
        /// Adds the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        public void Add(T item)
        {
            // Null is silently ignored, so the set never holds null through Add or Insert.
            if (item == null)
                return;

            // A duplicate by Equals is skipped before Adding is raised, so handlers only see new
            // items.
            if (!InnerSet.Contains(item))
            {
                bool cancel = OnAdding(item);
                if (!cancel)
                {
                    this.InnerSet.Add(item);
                    OnAdd(item);
                }
            }
        }

        /// <summary>
        /// Adds the range.
        /// </summary>
        /// <param name="list">The list.</param>
        public void AddRange(IEnumerable<T> list)
        {
            foreach (T item in list)
            {
                this.Add(item);
            }
        }

        /// <summary>
        /// Tentative d'ajout (plus de verification) dune liste d'element de type T
        /// TBase doit obligatoirement etre une classe derivant du type T
        /// </summary>
        /// <typeparam name="TBase">The type of the base.</typeparam>
        /// <param name="list">The list.</param>
        public void AddRange<TBase>(IEnumerable<TBase> list)
            where TBase : T
        {
            foreach (TBase item in list)
            {
                T toAdd = item;
                this.Add(toAdd);
            }
        }

        /// <summary>
        /// Removes the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        public bool Remove(T item)
        {
            // Removing is raised even when the item is absent; Removed fires only if something was
            // actually taken out.
            bool cancel = OnRemoving(item);
            bool toReturn = false;
            if (!cancel)
            {
                toReturn=this.InnerSet.Remove(item);
                if (toReturn)
                    OnRemove(item);
            }
            return toReturn;
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            // Clear raises no Removing event, so it cannot be cancelled, and Removed receives the
            // now-empty inner list rather than the removed items.
            this.InnerSet.Clear();
            OnRemove(this.InnerSet);
        }

        /// <summary>
        /// Determines whether the specified item contains item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>
        /// 	true if contains item.
        /// </returns>
        public bool Contains(T item)
        {
            return this.InnerSet.Contains(item);
        }

        /// <summary>
        /// Copies to.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        public void CopyTo(T[] array, int arrayIndex)
        {
            this.InnerSet.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>The count.</value>
        public int Count
        {
            get { return this.InnerSet.Count; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is read only.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is read only; otherwise, <c>false</c>.
        /// </value>
        public bool IsReadOnly
        {
            get { return false; }
        }

        #endregion

        #region IEnumerable<T> Members

        /// <summary>
        /// Gets the enumerator.
        /// </summary>
        /// <returns></returns>
        public IEnumerator<T> GetEnumerator()
        {
            return this.InnerSet.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Gets the enumerator.
        /// </summary>
        /// <returns></returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.InnerSet.GetEnumerator();
        }

        #endregion

        #region IList<T> Members

        /// <summary>
        /// Indexes the of.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        public int IndexOf(T item)
        {
            // Since the set holds no duplicates, the last index equals the first for items added
            // through Add or Insert.
            return this.InnerSet.LastIndexOf(item);
        }

        /// <summary>
        /// Inserts the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="item">The item.</param>
        public void Insert(int index, T item)
        {
            if (item == null)
                return;

            if (!InnerSet.Contains(item))
            {
                bool cancel = OnAdding(item);
                if (!cancel)
                {
                    this.InnerSet.Insert(index, item);
                    OnAdd(item);
                }
            }
        }

        /// <summary>
        /// Removes at.
        /// </summary>
        /// <param name="index">The index.</param>
        public void RemoveAt(int index)
        {
            T itemToDelete = default(T);
            try
            {
                // An out-of-range index is swallowed here, leaving default(T), so nothing is
                // removed and no event fires.
                itemToDelete = this.InnerSet[index];
            }
            catch
            {
            }
            if (itemToDelete != null)
            {
                bool cancel = OnRemoving(itemToDelete);
                if (!cancel)
                {
                    this.InnerSet.RemoveAt(index);
                    OnRemove(itemToDelete);
                }
            }
        }

        public T this[int index]
        {
            get
            {
                T toReturn = default(T);
                // Only the upper bound is checked: an index past the end returns default(T), while
                // a negative index still throws.
                if (index < this.InnerSet.Count)
                    toReturn = this.InnerSet[index];
                return toReturn;
            }
            set
            {
                // The setter skips the duplicate check and all events, so assigning an existing
                // item can create a duplicate.
                if (value != null)
                {
                    this.InnerSet[index] = value;
                }
            }
        }

        #endregion


        /// <summary>
        /// Returns a <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
        /// </returns>
        public override string ToString()
        {
            return this.ToString("{", "}", "|");
        }

        /// <summary>
        /// To the string.
        /// </summary>
        /// <param name="prefix">The prefix.</param>
        /// <param name="suffix">The suffix.</param>
        /// <param name="separator">The item separator.</param>
        /// <returns></returns>
        public string ToString(string prefix, string suffix, string separator)
        {
            System.Text.StringBuilder sb = new StringBuilder();
            sb.Append(prefix);
            int length = this.InnerSet.Count;
            if (length > 0)
            {
                int i = 0;
                for (i = 0; i < length - 1; i++)
                {
                    T item = this.InnerSet[i];
                    // Each item's ToString is called, so a set of {a, b} with defaults renders as
                    // "{a|b}".
                    sb.Append(item.ToString() + separator);
                }
                //add last item
                sb.Append(this.InnerSet[i].ToString());
            }
            sb.Append(suffix);
            return sb.ToString();
        }

        #region Events related

        /// <summary>
        /// Called when [adding].
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        protected virtual bool OnAdding(object item)
        {
            bool toReturn = false;
            if (!_freezed)
            {
                GenericSetEventArgs e = new GenericSetEventArgs(item);
                if (Adding != null)
                {
                    this.Adding(this, e);
                    // Only the cancel value from the last handler to set Cancel is seen, since all
                    // subscribers share one event args object.
                    toReturn = e.Cancel;
                }
            }
            return toReturn;
        }

        /// <summary>
        /// Called when [add].
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        protected virtual void OnAdd(object item)
        {
            if (!_freezed)
            {
                GenericSetEventArgs e = new GenericSetEventArgs(item);
                if (Added != null)
                {
                    this.Added(this, e);
                }
                if (Changed != null)
                {
                    this.Changed(this, e);
                }
            }
        }

        /// <summary>
        /// Called when [removing].
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        protected virtual bool OnRemoving(object item)
        {
            bool toReturn = false;
            if (!_freezed)
            {
                GenericSetEventArgs e = new GenericSetEventArgs(item);
                if (Removing != null)
                {
                    this.Removing(this, e);
                    toReturn = e.Cancel;
                }
            }
            return toReturn;
        }

        /// <summary>
        /// Called when [remove].
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        protected virtual void OnRemove(object item)
        {
            if (!_freezed)
            {
                GenericSetEventArgs e = new GenericSetEventArgs(item);
                if (Removed != null)
                {
                    this.Removed(this, e);
                }
                if (Changed != null)
                {
                    this.Changed(this, e);
                }
            }
        }
        #endregion


        #region ICloneable Members

        public object Clone()
        {
            GenericSet<T> toReturn = new GenericSet<T>();
            foreach (T element in this.InnerSet)
            {
                T toAdd = default(T);
                if (element is ICloneable)
                    toAdd = (T)(element as ICloneable).Clone();
                else
                    throw new InvalidOperationException("The objects contained in this set have to be cloneable");
                // Add drops a clone that is null or that Equals an earlier clone, so the copy can
                // be smaller than the source.
                toReturn.Add(toAdd);
            }
            return toReturn;
        }

        private GenericSet<T> shallowClone()
        {
            GenericSet<T> toReturn = new GenericSet<T>();
            foreach (T element in this.InnerSet)
            {
                // Elements are shared with the source, and the new set has no handlers, so the
                // events raised here reach no one.
                toReturn.Add(element);
            }
            return toReturn;
        }
        #endregion

    }


}
