using System;

namespace JALBERIO.Common.Collections
{
    /// <summary>
    /// Carries the element a GenericSet adds or removes; an Adding or Removing handler sets Cancel to veto it.
    /// </summary>
    public class GenericSetEventArgs : EventArgs
    {
        private object mItem;
        private bool mCancel;

        public GenericSetEventArgs(object item)
        {
            mItem = item;
        }

        public object Item
        {
            get { return mItem; }
        }

        public bool Cancel
        {
            get { return mCancel; }
            set { mCancel = value; }
        }
    }
}
