using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using System.Collections.ObjectModel;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Holds the items from one page; the owning page and the cut flag apply to all items in the
    /// collection at once.
    /// </summary>
    class CopiedItems: Collection<object>
    {
        // The host that this collection belongs to
        private IPage mHostPage;
        // Indicates whether or not this is a cut collection
        private bool mIsCutMode;
       
        // Get or Set the host page of the collection
        public IPage HostingPage
        {
            get { return mHostPage; }
            set { mHostPage = value; }
        }

        // Get or Set whether or not the collection is a cut or copy
        public bool CutMode
        {
            // True means the items were cut rather than copied, so a paste should treat them as
            // moved.
            get { return mIsCutMode; }
            set { mIsCutMode = value; }
        }
    }
}
