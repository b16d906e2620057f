/*
 * Describes a date-time point type: the base PointType holds id, name and firmware code, while
 * this class keeps format and separator tables plus a menu category and position. CompareTo orders
 * types for menus by category, then by position within that category.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class DateTimePointType : PointType, IDateTimePointType
    {
        /// <summary>
        /// Formats and separators are held as passed in; Formats and Separators return these same
        /// dictionaries, so edits through them change this type.
        /// </summary>
        private Dictionary<Int32, System.String> _formats;
        private Dictionary<Int32, System.String> _separators;
        private DisplayItemCategory _categoryId;
        private Int32 _orderId;

        internal DateTimePointType(Int32 id, String name, Int32 FirmwareCode, Dictionary<Int32, System.String> formats,
            Dictionary<Int32, System.String> separators, DisplayItemCategory categoryId, Int32 orderId)
            : base(id, name, FirmwareCode)
        {
            _formats = formats;
            _separators = separators;
            _categoryId = categoryId;
            _orderId = orderId;
        }

        #region IDateTimePointType Members

        public Dictionary<Int32, System.String> Formats
        {
            get { return _formats; }
        }

        public Dictionary<Int32, System.String> Separators
        {
            get { return _separators; }
        }

        #endregion

        #region IDisplayItem Members

        public DisplayItemCategory CategoryId
        {
            get { return _categoryId; }
        }

        public int OrderInMenu
        {
            get { return _orderId; }
        }
        #endregion

        #region IComparable Members

        /// <summary>
        /// obj must be an IDisplayItem or the cast throws. Example: two types in the same category
        /// with OrderInMenu 2 and 5 give a negative result, so the first sorts earlier; different
        /// categories decide on category alone.
        /// </summary>
        public int CompareTo(object obj)
        {
            IDisplayItem other = (IDisplayItem)obj;
            int res = CategoryId.CompareTo(other.CategoryId);
            if (res == 0)
            {
                res = OrderInMenu.CompareTo(other.OrderInMenu);
            }
            return res;
        }
        #endregion
    }
}
