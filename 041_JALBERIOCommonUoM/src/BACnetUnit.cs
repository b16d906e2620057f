/*
 * Adds a BACnet unit number and a settable default flag to a physical unit, passing everything
 * else unchanged to PhysicalUnit.
 */
using System;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    internal class BACnetUnit : PhysicalUnit, IBACnetUnit
    {
        private Int32 _bacnetId;
        private bool _isDefault;

        internal BACnetUnit
        (
            String id,
            String label,
            String flatLabel,
            String description,
            IQuantity quantity,
            Double a,
            Double b,
            Double c,
            IReadOnlyList<eMeasureSystem> unitSystems,
            Int32 bacnetId
        ) : base(id, label, flatLabel, description, quantity, a, b, c, unitSystems)
        {
            _bacnetId = bacnetId;
            _isDefault = false;
        }

        public Int32 BACnetId
        {
            get { return _bacnetId; }
        }

        /// <summary>
        /// Starts false; UoMManager sets it to true when any system's BACnet default equals
        /// BACnetId and never sets it back to false.
        /// </summary>
        public bool IsDefault
        {
            get { return this._isDefault; }
            set { this._isDefault = value; }
        }
    }
}
