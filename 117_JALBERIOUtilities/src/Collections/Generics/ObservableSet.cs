using System;
using System.Collections.Generic;
using JALBERIO.Common.Collections;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.Utilities.Collections.Generics
{
    /// <summary>
    /// GenericSet whose events carry NotifyCollectionEventArgs. The GenericSet events are raised
    /// first; an Adding or Removing cancelled there is not raised here. Frozen events raise neither.
    /// </summary>
    [Serializable]
    public class ObservableSet<T> : GenericSet<T>, ICloneable
    {
        public new event EventHandler<NotifyCollectionEventArgs> Adding;

        public new event EventHandler<NotifyCollectionEventArgs> Added;

        public new event EventHandler<NotifyCollectionEventArgs> Removing;

        public new event EventHandler<NotifyCollectionEventArgs> Removed;

        public ObservableSet()
        {
        }

        public new ObservableSet<T> FindAll(Predicate<T> match)
        {
            ObservableSet<T> toReturn = new ObservableSet<T>();
            foreach (T item in this)
            {
                if (match(item))
                    toReturn.Add(item);
            }
            return toReturn;
        }

        /// <summary>
        /// Shallow modes share the elements; the others put a clone of each element in the new set
        /// and throw InvalidOperationException for an element that is not ICloneable. The new set
        /// has no handlers.
        /// </summary>
        public ObservableSet<T> Clone(eCloningMode mode)
        {
            ObservableSet<T> toReturn = new ObservableSet<T>();
            foreach (T item in this)
            {
                toReturn.Add(mode == eCloningMode.Shallow ? item : CloningUtility.CloneItem(item));
            }
            return toReturn;
        }

        public new ObservableSet<T> Clone()
        {
            return Clone(eCloningMode.Deep);
        }

        object ICloneable.Clone()
        {
            return Clone(eCloningMode.Deep);
        }

        protected override bool OnAdding(object item)
        {
            bool cancel = base.OnAdding(item);
            if (!cancel && !_freezed && Adding != null)
            {
                NotifyCollectionEventArgs e = new NotifyCollectionEventArgs(item);
                Adding(this, e);
                cancel = e.Cancel;
            }
            return cancel;
        }

        protected override void OnAdd(object item)
        {
            base.OnAdd(item);
            if (!_freezed && Added != null)
            {
                Added(this, new NotifyCollectionEventArgs(item));
            }
        }

        protected override bool OnRemoving(object item)
        {
            bool cancel = base.OnRemoving(item);
            if (!cancel && !_freezed && Removing != null)
            {
                NotifyCollectionEventArgs e = new NotifyCollectionEventArgs(item);
                Removing(this, e);
                cancel = e.Cancel;
            }
            return cancel;
        }

        protected override void OnRemove(object item)
        {
            base.OnRemove(item);
            if (!_freezed && Removed != null)
            {
                Removed(this, new NotifyCollectionEventArgs(item));
            }
        }
    }
}
