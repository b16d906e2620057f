using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles;

namespace JALBERIO.FXCommProN2.Client.WatchedItems
{
    /// <summary>
    /// Copy of a network item of the device profile, which keeps the value read from the device and
    /// hands the skin's reads and writes of it to its listeners (ItemEvent).
    /// </summary>
    [Serializable]
    public class WatchedItem : NetworkItem
    {
        private INetworkItem _source;
        private SkinAction _action = SkinAction.Read;

        public event WatchedItemEvent ItemEvent;
        public event WatchedItemException ItemException;

        public WatchedItem(INetworkItem item)
            : base(item.Name, item.Type)
        {
            _source = item;
            Key = item.Key;
            UserName = item.UserName;
            TypeOverride = item.TypeOverride;
            Value = item.Value;
        }

        /// <summary>
        /// The operation the value comes from.
        /// </summary>
        public SkinAction Action
        {
            get { return _action; }
            set { _action = value; }
        }

        public override eItemCategory ItemCategory
        {
            get { return _source.ItemCategory; }
        }

        public override eDirection Direction
        {
            get { return _source.Direction; }
        }

        public override bool IsPermanent
        {
            get { return _source.IsPermanent; }
        }

        /// <summary>
        /// Keeps the value read from the device; a value the item cannot take raises ItemException.
        /// </summary>
        public void UpdateValue(IValue value)
        {
            try
            {
                Value = value;
            }
            catch (Exception ex)
            {
                if (ItemException != null)
                    ItemException(this, new WatchedItemExceptionArgs(this, ex));
            }
        }

        /// <summary>
        /// The skin's read (Read) or write (Write, with the value) of the item, raised as ItemEvent for
        /// the device to carry out; what the device answers comes back through UpdateValue.
        /// </summary>
        public void Request(SkinAction action, IValue value)
        {
            if (ItemEvent != null)
                ItemEvent(this, value == null ? new WatchedItemActionEventArgs(action, this) : new WatchedItemActionAndValueEventArgs(action, this, value));
        }
    }

    /// <summary>
    /// An operation done on a watched item.
    /// </summary>
    public class WatchedItemActionEventArgs : EventArgs
    {
        private SkinAction _action;
        private WatchedItem _watchedItem;

        public WatchedItemActionEventArgs(SkinAction action, WatchedItem watchedItem)
        {
            _action = action;
            _watchedItem = watchedItem;
        }

        public SkinAction Action
        {
            get { return _action; }
        }

        public WatchedItem WatchedItem
        {
            get { return _watchedItem; }
        }
    }

    /// <summary>
    /// An operation done on a watched item, with the value it gave.
    /// </summary>
    public class WatchedItemActionAndValueEventArgs : WatchedItemActionEventArgs
    {
        private IValue _value;

        public WatchedItemActionAndValueEventArgs(SkinAction action, WatchedItem watchedItem, IValue value)
            : base(action, watchedItem)
        {
            _value = value;
        }

        public IValue Value
        {
            get { return _value; }
        }
    }

    /// <summary>
    /// A failure while updating a watched item.
    /// </summary>
    public class WatchedItemExceptionArgs : EventArgs
    {
        private WatchedItem _watchedItem;
        private Exception _exception;

        public WatchedItemExceptionArgs(WatchedItem watchedItem, Exception exception)
        {
            _watchedItem = watchedItem;
            _exception = exception;
        }

        public WatchedItem WatchedItem
        {
            get { return _watchedItem; }
        }

        public Exception Exception
        {
            get { return _exception; }
        }
    }
}
