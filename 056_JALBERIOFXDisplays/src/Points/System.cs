using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// A system item with an out-of-range min and max, a text id, and a menu category and order.
    /// </summary>
    [Serializable()]
    public class SystemItem : ISystem, IFirmwareItem
    {
        /// <summary>
        /// Id of the system item
        /// </summary>
        private int _id; 

        /// <summary>
        /// Name of the system item
        /// </summary>
        private string _name; 

        /// <summary>
        /// Out of range max of the system iteam
        /// </summary>
        private double _max; 

        /// <summary>
        /// Out of range min for the system item
        /// </summary>
        private double _min; 

        /// <summary>
        /// Corresponding code for the system item
        /// </summary>
        private int _FirmwareCode;

        /// <summary>
        /// Indicates wheter or not this system item is currently in use in the display
        /// </summary>
        private bool _inUse;

        /// <summary>
        /// Text id of the system item
        /// </summary>
        private int _textId;

        /// <summary>
        /// Current category of the system iteam
        /// </summary>
        private DisplayItemCategory _categoryId;

        /// <summary>
        /// Current menu order of the system item
        /// </summary>
        private int _orderId;

        /// <summary>
        /// Constructs the system item
        /// </summary>
        /// <param name="id">ID of the system item</param>
        /// <param name="FirmwareCode">Code of the system item</param>
        /// <param name="name">Name of the system iteM</param>
        /// <param name="textId">Text ID associated to the system item</param>
        /// <param name="min">Out of range min of the system item</param>
        /// <param name="max">Out of range max of the system item</param>
        /// <param name="categId">Category ID of the system item</param>
        /// <param name="orderId">Order of the system item in the System category</param>
        internal SystemItem(int id, int FirmwareCode, string name, int textId, double min, double max, DisplayItemCategory categId, int orderId)
        {
            _id = id;
            _FirmwareCode = FirmwareCode;
            _name = name;
            _min = min;
            _max = max;
            // Every system item starts unused. The InUse setter is what marks it as taken.
            _inUse = false;
            _textId = textId;
            _categoryId = categId;
            _orderId = orderId;
        }

        #region ISystem Members
        /// <summary>
        /// Gets the system item id
        /// </summary>
        public int Id
        {
            get
            {
                return _id;
            }
        }

        /// <summary>
        /// Gets the system item name
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
        }

        /// <summary>
        /// Gets whether or not this system item is currently associated to the system item out of ranges on a device diff.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the system item out of range max
        /// </summary>
        public double Max
        {
            get
            {
                return _max;
            }
            set
            {
                _max = value;
            }
        }

        /// <summary>
        /// Gets or sets the system item out of range min
        /// </summary>
        public double Min
        {
            get
            {
                return _min;
            }
            set
            {
                _min = value;
            }
        }

        /// <summary>
        /// Gets or sets the system item category
        /// </summary>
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

        /// <summary>
        /// Gets the system item in menu order
        /// </summary>
        public int OrderInMenu
        {
            get
            {
                return _orderId;
            }
        }

        /// <summary>
        /// Gets the firmware code of the system item code
        /// </summary>
        public int FirmwareCode
        {
            get
            {
                return _FirmwareCode;
            }
        }

        /// <summary>
        /// Gets the text ID of the system item
        /// </summary>
        internal int TextId
        {
            get
            {
                return _textId;
            }
        }
     
        #endregion
     
        #region IComparable Members
        /// <summary>
        /// Compares the object and returns corresponding sorting mask. No items passed to this function shpuld be null objects.
        /// </summary>
        /// <param name="obj">IDisplayItem Object</param>
        /// <returns>-1 if this object is "smaller" than the supplied one, 0 if they are equals, or 1 if this obhject is greater than the supplied one.</returns>
        public int CompareTo(object obj)
        {
            // The cast throws InvalidCastException for an object that is not an IDisplayItem. A
            // null obj throws when the category is read.
            IDisplayItem item = (IDisplayItem)obj;

            // Items sort by category first and by menu order within a category. Two items equal on
            // both compare as 0, whatever their ids.
            int result = CategoryId.CompareTo(item.CategoryId);

            if (result == 0)
            {
                result = OrderInMenu.CompareTo(item.OrderInMenu);
            }
            return result;
        }
        #endregion
    }
}
