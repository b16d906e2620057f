/*
 * Presents one BACnet property of an object as a read-only name and value pair, with the name
 * derived from the numeric property id.
 */
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// This converter is declared on the class, so it applies wherever a PropertyInfoDetails is
    /// shown, including as an element of a DetailsCollection.
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(PropertyInfoConverter))]
    public class PropertyInfoDetails
    {
        private IP2PPropertyInfo _propertyInfo;

        public PropertyInfoDetails(IP2PPropertyInfo propertyInfo)
        {
            _propertyInfo = propertyInfo;
        }

        #region Properties
        /// <summary>
        /// Property's Name
        /// </summary>
        [System.ComponentModel.Category("Property Name")]
        [System.ComponentModel.Description("BACnet Property Name")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public string Name
        {
            get
            {
                // The cast succeeds even when Id matches no enum member, and ToString then returns
                // the number itself; for example, an undefined id 9999 displays as "9999".
                eBACnetPropertyIdentifier id = (eBACnetPropertyIdentifier)_propertyInfo.Id;

                return id.ToString();
            }
        }

        /// <summary>
        /// Property's Value
        /// </summary>
        [System.ComponentModel.Category("Property Value")]
        [System.ComponentModel.Description("BACnet Property Value")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public string Value
        {
            get { return _propertyInfo.Value; }
        }
        #endregion Properties

        #region Overriden stuff
        /// <summary>
        /// Returns the property's value
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Returns the same text as Value, so wherever the item is shown as text it displays
            // the property's value, not its name.
            return _propertyInfo.Value;
        }
        #endregion
    }
}
