/*
 * Holds the identity of a unit of measure (ID, labels, description) plus a link to its quantity.
 * The quantity is the only field that can change after construction, through SetQuantity, which
 * lets UoMManager create a unit first and attach its quantity afterwards.
 */
using System;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    internal class BaseUnit : IBaseUnit, IComparable
    {
        private String _id;
        private String _label;
        private String _flatLabel;
        private String _description;
        private IQuantity _quantity;

        internal BaseUnit(String id, String label, String flatLabel, String description, IQuantity quantity)
        {
            _id = id;
            _label = label;
            _description = description;
            _quantity = quantity;
            _flatLabel = flatLabel;
        }
        #region IBaseUnit Members

        public String ID
        {
            get { return _id; }
        }

        public String Label
        {
            get { return _label; }
        }

        public String FlatLabel
        {
            get { return _flatLabel; }
        }

        public String Description
        {
            get { return _description; }
        }

        public IQuantity UnitQuantity
        {
            get { return _quantity; }
        }
        #endregion

        #region IComparable Members
        internal void SetQuantity(IQuantity quantity)
        {
            _quantity = quantity;
        }

        /// <summary>
        /// Orders units by a culture-sensitive comparison of their ID strings. An argument that is
        /// not a BaseUnit throws InvalidCastException, and null throws NullReferenceException.
        /// </summary>
        public int CompareTo(object obj)
        {
            BaseUnit temp = (BaseUnit)obj;
            return _id.CompareTo(temp._id);
        }
        #endregion
    }
}
