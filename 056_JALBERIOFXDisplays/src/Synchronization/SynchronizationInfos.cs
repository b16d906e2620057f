/*
 * Collects the display points that reference one control item key, together with the IDs of their
 * page and folder. The search walks every folder, page and point of the application once. The
 * result is cached under the key given at construction.
 */
namespace JALBERIO.FX.Displays.Synchronization
{
        using System;
    using System.Collections.Generic;
using JALBERIO.Common.Displays.Points;
using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Items;
using JALBERIO.FX.Displays.Buttons;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.Common.Displays.Events;
using JALBERIO.FX.Displays.Events;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Synchronization;

    public class SynchronizationInfos : ISynchronizationInfos
    {
        private IDisplayApplication _appl;
        private string _itemKey;
        /// <summary>
        /// Keyed by item key, but only _itemKey is ever added, so it caches a single result list.
        /// </summary>
        private Dictionary<string, List<ISynchronizationPointInfo>> _affectedDisplayPoints;

        internal SynchronizationInfos(IDisplayApplication appl, string itemKey)
        {
            _appl = appl;
            _itemKey = itemKey;
            _affectedDisplayPoints = new Dictionary<string, List<ISynchronizationPointInfo>>();
        }

        #region ISynchronizationInfos

        public List<ISynchronizationPointInfo> GetPointsInfos()
        {


            // The first call fills the list; later calls return the same list instance without
            // searching again, so later changes to the application are not reflected.
            if (!_affectedDisplayPoints.ContainsKey(_itemKey))
            {
                _affectedDisplayPoints.Add(_itemKey, new List<ISynchronizationPointInfo>());
                foreach (Folder folder in _appl.Folders)
                {
                    foreach (Page page in folder.Pages)
                    {
                        foreach (IPoint p in page.Points)
                        {
                            IControlApplicationItem dp =
                                            p.DataPoint as IControlApplicationItem;
                            // Points without an IControlApplicationItem data point are skipped;
                            // the rest are matched on their referenced item's key.
                            if ((dp != null)  &&
                                (dp.ReferencedItem.Key.Equals(_itemKey)))
                            {
                                 _affectedDisplayPoints[_itemKey].Add(
                                     new SynchronizationPointInfo(p,
                                                        page.ID,
                                                        folder.ID));
                            }
                        }
                    }
                }

            }
            return _affectedDisplayPoints[_itemKey];
        }

        #endregion
    }
}
