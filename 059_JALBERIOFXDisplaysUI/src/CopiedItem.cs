/*
 * Holds what the layout copied or cut until it is pasted: the source object, the page it came from
 * and whether it was cut. The shorter constructors chain down, with cutMode defaulting to false
 * and hostingPage to null, so HostingPage is set only by the three-argument constructor. Only
 * CutMode can change after construction.
 */
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// The folder, page or point copied (or cut) in the layout, waiting to be pasted.
    /// </summary>
    class CopiedItem
    {
        private object mSource;
        private IPage mHostingPage;
        private bool mCutMode;

        public CopiedItem(object source)
            : this(source, false)
        {
        }

        public CopiedItem(object source, bool cutMode)
            : this(source, null, cutMode)
        {
        }

        public CopiedItem(object source, IPage hostingPage, bool cutMode)
        {
            mSource = source;
            mHostingPage = hostingPage;
            mCutMode = cutMode;
        }

        public object Source
        {
            get { return mSource; }
        }

        public IPage HostingPage
        {
            get { return mHostingPage; }
        }

        public bool CutMode
        {
            get { return mCutMode; }
            set { mCutMode = value; }
        }
    }
}
