/*
 * Holds a BACnet object template: a name, an object type, an icon and a makeable flag, all set
 * once by the constructor. Internal properties and explicit IBACnetObjTemplate members read the
 * same fields.
 */
using System;

using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet
{
    internal class BACnetObjTemplate : IBACnetObjTemplate
    {
        private string _name;
        private eBACnetObjectTypes _type;
        private string _icon;
        private bool _makeable;

        internal BACnetObjTemplate(string name, eBACnetObjectTypes type, string icon, bool makeable)
        {
            _name = name;
            _type = type;
            _makeable = makeable;
            _icon = icon;
        }

        internal string Name
        {
            get { return _name; }
        }

        internal eBACnetObjectTypes Type
        {
            get { return _type; }
        }

        internal bool Makeable
        {
            get {return _makeable;}
        }

        internal string Icon
        {
            get { return _icon; }
        }

		#region IBACnetObjTemplate Members

        /// <summary>
        /// The explicit interface members return the same fields as the internal properties, so the
        /// two views cannot differ.
        /// </summary>
        string IBACnetObjTemplate.Name
        {
            get { return _name; }
        }

        eBACnetObjectTypes IBACnetObjTemplate.Type
        {
            get { return _type; }
        }

        string IBACnetObjTemplate.Icon
        {
            get { return _icon; }
        }

        bool IBACnetObjTemplate.Makeable
        {
            get { return _makeable; }
        }

        #endregion IBACnetObjTemplate Members
    }
}
