/*
 * Holds one preference: its id, firmware code, name, text id, menu category, menu position and the
 * set of enum statuses it can take, with a settable in-use flag and category. Instances compare by
 * category first and then by menu order, so a sorted collection of them follows menu layout.
 * ToString joins the id and name with a comma.
 */
using System;
using System.Xml.Schema;

using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class Preference : IPreference
    {
        #region Members
       
        #endregion

        #region Internal Interface

        internal Preference(int id, int FirmwareCode, string name, int textid, DisplayItemCategory categId, int orderId, ObservableSet<IEnumStatus> statuses)
        {
            _id = id;
            _FirmwareCode = FirmwareCode;
            _name = name;
            _statuses = statuses;
            // A new preference starts not in use, and only the InUse setter changes that.
            _inUse = false;
            _textId = textid;
            _categoryId = categId;
            _orderId = orderId;
        }

        internal int TextId { get { return _textId; } }

        #endregion

        #region IPreference Interface

        public int Id { get { return _id; } }

        public string Name { get { return _name; } }

        public bool InUse
        {
            get
            {
                return _inUse;
            }
            set
            {
                _inUse = value;
            }
        }

        public ObservableSet<IEnumStatus> PreferenceStatuses { get { return _statuses; } }

        public DisplayItemCategory CategoryId
        {
            get
            {
                return _categoryId;
            }
            set
            {
                _categoryId = value;
            }
        }

        public int OrderInMenu { get { return _orderId; } }

        public int FirmwareCode { get { return _FirmwareCode; } }
        #endregion

        #region IComparable Interface

        public int CompareTo(object obj)
        {
            // The argument must be an IDisplayItem, and any other type throws InvalidCastException
            // here.
            IDisplayItem other = (IDisplayItem)obj;
            int ret = CategoryId.CompareTo(other.CategoryId);
            // Menu order only breaks ties within one category; for example, two items in the same
            // category with OrderInMenu 2 and 5 give a negative result, so the first sorts
            // earlier.
            if (ret == 0)
                ret = OrderInMenu.CompareTo(other.OrderInMenu);
            return ret;
        }

        #endregion

        #region Protected

        #endregion

        #region System.Object Overrides

        public override string ToString()
        {
            // For example, id 7 and name Speed give "7,Speed".
            return String.Concat(_id, ",", _name);
        }

        #endregion

        #region Private

        private string _name;
        private int _id;
        private int _FirmwareCode;
        private bool _inUse;
        private ObservableSet<IEnumStatus> _statuses;
        private int _textId;
        private DisplayItemCategory _categoryId;
        private int _orderId;
        #endregion
    }
}
