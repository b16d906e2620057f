/*
 * Wraps a P2P object's info for a PropertyGrid, showing its identity under "Object Parameters" and
 * its BACnet properties under "Object Properties". The constructor turns the property list into a
 * DetailsCollection of PropertyInfoDetails once. The attributes on Properties attach
 * PropertyCollectionConverter and FakeEditor to that grid entry.
 */
using System;

using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    public class ObjectInfoDetails
    {
        private IP2PObjectInfo _objectInfo = null;
        private DetailsCollection _properties;

        public ObjectInfoDetails(IP2PObjectInfo objectInfo)
        {
            _objectInfo = objectInfo;

            _properties = new DetailsCollection();
            // Built only here, so items added to objectInfo.Properties later do not appear, while
            // the scalar getters below read the wrapped object on every access.
            foreach (IP2PPropertyInfo propertyInfo in objectInfo.Properties)
            {
                PropertyInfoDetails prop = new PropertyInfoDetails(propertyInfo);
                _properties.Add(prop);
            }
        }

        #region Properties

        /// <summary>
        /// ID of the object
        /// </summary>
        [System.ComponentModel.Category("Object Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public int ID
        {
            get { return _objectInfo.Id; }
        }

        /// <summary>
        /// Instance number of the object
        /// </summary>
        [System.ComponentModel.Category("Object Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public int InstanceNumber
        {
            get { return _objectInfo.Instance; }
        }

        /// <summary>
        /// Name of the object
        /// </summary>
        [System.ComponentModel.Category("Object Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public string Name
        {
            get { return _objectInfo.Name; }
        }

        /// <summary>
        /// Type of the object
        /// </summary>
        [System.ComponentModel.Category("Object Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public eBACnetObjectTypes Type
        {
            get { return _objectInfo.Type; }
        }

        /// <summary>
        /// Parent of the object
        /// </summary>
        [System.ComponentModel.Category("Object Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public string ParentController
        {
            // Formats the parent controller as its name followed by its MAC address in
            // parentheses; for example, name "Boiler" with MacAddress 12 gives "Boiler (12)".
            // ParentController must be non-null when the grid reads this.
            get { return _objectInfo.ParentController.Name + " (" + _objectInfo.ParentController.MacAddress.ToString() + ")"; }
        }

        /// <summary>
        /// Properties of the object
        /// </summary>
        [System.ComponentModel.Category("Object Properties")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.Editor(typeof(FakeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [System.ComponentModel.TypeConverter(typeof(PropertyCollectionConverter))]

        public DetailsCollection Properties
        {
            get { return _properties; }
        }

        #endregion Properties
    }
}
