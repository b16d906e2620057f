/*
 * Holds an object name, its BACnet object type and a property name, set once by the internal
 * constructor and exposed only through read-only internal properties.
 */
using System;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.UI.BACnet
{
    public class MissingLink
    {
        private eBACnetObjectTypes _objType;
        private string _propertyName = String.Empty;
        private string _objectName = String.Empty;

        /// <summary>
        /// Arguments are stored exactly as passed, without any null check.
        /// </summary>
        internal MissingLink(string objectName, eBACnetObjectTypes objType, string propertyName)
        {
            _objectName = objectName;
            _objType = objType;
            _propertyName = propertyName;
        }

        internal string ObjectName
        {
            get { return _objectName; }
        }
        internal string PropertyName
        {
            get { return _propertyName; }
        }
        internal eBACnetObjectTypes ObjectType
        {
            get { return _objType; }
        }
    }
}
