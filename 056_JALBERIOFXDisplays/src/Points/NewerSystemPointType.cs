/*
 * Defines a point type that, besides the id, name and firmware code passed to its base, carries a
 * set of system items that callers can read or search by id.
 */
using System;


using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class SystemPointType : PointType, ISystemPointType
    {
        #region Internal Interface
        internal SystemPointType(int id, string name, int FirmwareCode, ObservableSet<ISystem> sysItems)
            : base(id, name, FirmwareCode)
        {
            _systemItems = sysItems;
        }
        #endregion
        #region ISystemPointType Interface
        public ObservableSet<ISystem> AvailableSystemItems { get { return _systemItems; } }
        #endregion

        /// <summary>
        /// Looks up a system item by matching each item's Id against the requested id through the
        /// set's Find predicate.
        /// </summary>
        internal ISystem GetSystem(int id)
        {
            return _systemItems.Find(x =>
            {
                return x.Id == id;
            });
        }
        #region Members
        private ObservableSet<ISystem> _systemItems;
        #endregion
    }
}
