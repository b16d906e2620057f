using JALBERIO.Common.Collections;

namespace JALBERIO.Utilities.Collections
{
    /// <summary>
    /// Carries the element an ObservableSet adds or removes; Adding and Removing handlers set Cancel to veto it.
    /// </summary>
    public class NotifyCollectionEventArgs : GenericSetEventArgs
    {
        public NotifyCollectionEventArgs(object item)
            : base(item)
        {
        }
    }
}
