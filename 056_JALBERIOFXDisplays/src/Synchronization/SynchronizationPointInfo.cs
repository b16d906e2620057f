/*
 * Pairs an affected display point with the IDs of the page and folder that contain it; only the
 * point is exposed, and the IDs are stored without an accessor here.
 */
namespace JALBERIO.FX.Displays.Synchronization
{
    using JALBERIO.Common.Displays.Points;
    using JALBERIO.Common.Displays.Pages;
    using JALBERIO.Common.Displays.Synchronization;

    public class SynchronizationPointInfo :ISynchronizationPointInfo
    {
        private string _pageID;
        private string _folderID;
        private IPoint _point;

        internal SynchronizationPointInfo(IPoint p, string pageID, string folderID)
        {
            _point = p;
            _pageID = pageID;
            _folderID = folderID;
        }
        #region ISynchronizationPointInfo 

        public IPoint Point
        {
            get
            {
                return _point;
            }
        }

        #endregion
    }
}
