/*
 * A profile of device items that adds a typed list of its CPs, removal of an NV by position, and
 * sorting of the CPs by Index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Profiles
{
    [Serializable]
    public class DeviceProfile : Profile<IDeviceItem>, JALBERIO.Common.Application.IDeviceProfile
    {
        /// <summary>
        /// The CPs as device CPs, in a new list on each call.
        /// </summary>
        public List<IDeviceCP> DeviceCPs
        {
            // Permanent items that are not IDeviceCP are left out. The list is a copy, so changing
            // it leaves the profile unchanged.
            get { return m_permanentList.OfType<IDeviceCP>().ToList(); }
        }

        #region IProfile<T> implementation

        public DeviceProfile() : base()
        {
        }
        #endregion IProfile<T> implementation

        public void RemoveNV(int index) {
            // Removes by list position, not by Index. The remaining NVs keep the Index values
            // AddItem gave them, so the two can differ afterwards.
            m_volatileList.RemoveAt(index);
        }

        public void SortCPs() {
            // List.Sort is not stable, so CPs with equal Index may end in either order.
            m_permanentList.Sort(new SimpleComparer());
        }

        private class SimpleComparer : IComparer<IDeviceItem>
        {
            public int Compare(IDeviceItem x, IDeviceItem y)
            {
                // Null items sort before all others, and two nulls are equal.
                if (x == null && y == null)
                {
                    return 0;
                }
                else if (x == null)
                {
                    return -1;
                }
                else if (y == null)
                {
                    return 1;
                }
                else
                {
                    if (x.Index == y.Index)
                    { return 0; }
                    else if (x.Index > y.Index)
                    { return 1; }
                    else
                    { return -1; }
                }
            }
        }
    }
}
