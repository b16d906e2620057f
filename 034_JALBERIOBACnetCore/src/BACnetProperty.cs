/*
 * Stores one property's raw text value and numeric identifier together with four qualifier groups,
 * each a separate object from BACnetPropertyQualifiers.cs. Every member is a plain virtual get/set
 * pair with no validation, so the many empty subclasses inherit this storage unchanged and may
 * override any accessor.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for BACnetProperty.
	/// </summary>
	[Serializable()]
	public class BACnetProperty
	{
        //# Codegen 1.00 :
        //# Below is user modifiable section.

        string _Value;
        /// <summary>
        /// Starts at 0 until assigned, and nothing here checks it against any range.
        /// </summary>
        int _BACnetPropertyIdentifier;

        /// <summary>
        /// All four qualifier references start null. A caller must assign each one before reading
        /// through it, and the getter returns that same shared instance.
        /// </summary>
        GenericQualifiers _GenericQualifiers;
        DesignQualifiers _DesignQualifiers;
        CommissioningQualifiers _CommissioningQualifiers;
        CompileQualifiers _CompileQualifiers;


        public virtual string Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        public virtual int BACnetPropertyIdentifier
        {
            get { return _BACnetPropertyIdentifier; }
            set { _BACnetPropertyIdentifier = value; }
        }

        public virtual GenericQualifiers GenericQualifiers
        {
            get { return _GenericQualifiers; }
            set { _GenericQualifiers = value; }
        }

        public virtual DesignQualifiers DesignQualifiers
        {
            get { return _DesignQualifiers; }
            set { _DesignQualifiers = value; }
        }

        public virtual CommissioningQualifiers CommissioningQualifiers
        {
            get { return _CommissioningQualifiers; }
            set { _CommissioningQualifiers = value; }
        }

        public virtual CompileQualifiers CompileQualifiers
        {
            get { return _CompileQualifiers; }
            set { _CompileQualifiers = value; }
        }

		//# Codegen: End of user modifiable section.
	}
}
