using System;
using System.ComponentModel;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// Base class representing a BACnet Object in Idea.
    /// </summary>
    [Serializable()]
    public class BACnetObject
    {
        /// <summary>
        /// Properties common to every object. Generate fills each of them from the type's XML
        /// table, so every property type needs a matching o: element.
        /// </summary>
        private ObjectIdentifier _ObjectIdentifier;
        private ObjectName _ObjectName;
        private ObjectType _ObjectType;
        private Description _Description;

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual ObjectIdentifier ObjectIdentifier
        {
            get { return this._ObjectIdentifier; }
            set { this._ObjectIdentifier = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual ObjectName ObjectName
        {
            get { return this._ObjectName; }
            set { this._ObjectName = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual ObjectType ObjectType
        {
            get { return this._ObjectType; }
            set { this._ObjectType = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Description Description
        {
            get { return this._Description; }
            set { this._Description = value; }
        }
    }
}
