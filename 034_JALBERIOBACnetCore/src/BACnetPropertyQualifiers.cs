/*
 * Groups the metadata attached to a BACnetProperty into four holder classes (generic, design,
 * commissioning and compile), plus the enums their fields use. Each holder is a set of virtual
 * properties over private fields with no logic, so nothing enforces combinations; for example,
 * IsEditable can be true while IsVisible is false. A fresh instance has every bool false, every
 * int 0 and every enum at its first member.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// GenericQualifiers
    /// </summary>
    [Serializable()]
    public class GenericQualifiers
    {
        //# Codegen 1.00 : Below is user modifiable section.        
        //# Codegen: End of user modifiable section.
        bool _IsFx;
        /// <summary>
        /// Plain int with no range check. It is 0 by default, so all unassigned properties tie on
        /// the same order value.
        /// </summary>
        int _UIOrder;
        /// <summary>
        /// Defaults to R, the member with value 0.
        /// </summary>
        BACnetConformanceCode _ConformanceCode;

        public virtual bool IsFx
        {
            get { return _IsFx; }
            set { _IsFx = value; }
        }

        public virtual int UIOrder
        {
            get { return _UIOrder; }
            set { _UIOrder = value; }
        }

        public virtual BACnetConformanceCode ConformanceCode
        {
            get { return _ConformanceCode; }
            set { _ConformanceCode = value; }
        }
    }


    /// <summary>
    /// DesignQualifiers
    /// </summary>
    [Serializable()]
    public class DesignQualifiers
    {
        //# Codegen 1.00 : Below is user modifiable section.        
        //# Codegen: End of user modifiable section.
        bool _IsVisible;
        /// <summary>
        /// Defaults to TEXTBOX, the first member of BACnetPropertyUIType.
        /// </summary>
        BACnetPropertyUIType _UIType;
        bool _IsAssociable;
        bool _IsEditable;

        /// <summary>
        /// Both flags start false, and nothing in this class links HasRelatedProperty to any other
        /// field.
        /// </summary>
        bool _HasRelatedProperty;
        bool _ToBeSaved;

        public virtual bool IsVisible
        {
            get { return _IsVisible; }
            set { _IsVisible = value; }
        }

        public virtual BACnetPropertyUIType UIType
        {
            get { return _UIType; }
            set { _UIType = value; }
        }

        public virtual bool IsAssociable
        {
            get { return _IsAssociable; }
            set { _IsAssociable = value; }
        }

        public virtual bool IsEditable
        {
            get { return _IsEditable; }
            set { _IsEditable = value; }
        }

        public virtual bool HasRelatedProperty
        {
            get { return _HasRelatedProperty; }
            set { _HasRelatedProperty = value; }
        }

        public virtual bool ToBeSaved
        {
            get { return _ToBeSaved; }
            set { _ToBeSaved = value; }
        }

    }

    /// <summary>
    /// CommissioningQualifiers
    /// </summary>
    [Serializable()]
    public class CommissioningQualifiers
    {
        //# Codegen 1.00 : Below is user modifiable section.        
        //# Codegen: End of user modifiable section.
        bool _IsVisible;
        /// <summary>
        /// Kept apart from the design-time UIType, so the two can differ for the same property.
        /// </summary>
        BACnetPropertyUIType _UIType;
        
        bool _IsEditable;
        bool _IsCommandable;
        bool _IsOverride;

        /// <summary>
        /// These four flags default to false and are set independently. Nothing here stops a ReadOn
        /// flag from being true while IsSupported is false.
        /// </summary>
        bool _IsSupported;
        bool _ReadOnInit;
        bool _ReadOnSelect;
        bool _ReadOnPoll;

        public virtual bool IsVisible
        {
            get { return _IsVisible; }
            set { _IsVisible = value; }
        }

        public virtual BACnetPropertyUIType UIType
        {
            get { return _UIType; }
            set { _UIType = value; }
        }

        public virtual bool IsEditable
        {
            get { return _IsEditable; }
            set { _IsEditable = value; }
        }

        public virtual bool IsCommandable
        {
            get { return _IsCommandable; }
            set { _IsCommandable = value; }
        }

        public virtual bool IsOverride
        {
            get { return _IsOverride; }
            set { _IsOverride = value; }
        }

        /// <summary>
        /// IsSupported
        /// </summary>
        public virtual bool IsSupported
        {
            get { return _IsSupported; }
            set { _IsSupported = value; }
        }

        /// <summary>
        /// ReadOnInit
        /// </summary>
        public virtual bool ReadOnInit
        {
            get { return _ReadOnInit; }
            set { _ReadOnInit = value; }
        }

        public virtual bool ReadOnSelect
        {
            get { return _ReadOnSelect; }
            set { _ReadOnSelect = value; }
        }

        /// <summary>
        /// ReadOnPoll
        /// </summary>
        public virtual bool ReadOnPoll
        {
            get { return _ReadOnPoll; }
            set { _ReadOnPoll = value; }
        }

    }

    /// <summary>
    /// CompileQualifiers
    /// </summary>
    [Serializable()]
    public class CompileQualifiers
    {

        /// <summary>
        /// Unlike the other three holders, this class has no codegen markers. Its fields still
        /// default to false, 0 and None.
        /// </summary>
        bool _ToBeCompiled;
        /// <summary>
        /// Plain int, 0 by default, with no check for duplicates across properties.
        /// </summary>
        int _CDBOrder;
        /// <summary>
        /// Its summary limits it to strings, yet it is 0 when unset and nothing ties it to
        /// ValueType being String.
        /// </summary>
        int _Length;
        /// <summary>
        /// Defaults to BACnetTypes.None, value 0.
        /// </summary>
        BACnetTypes _ValueType;
        BACnetPropertyReferenceType _ReferenceType;

        /// <summary>
        /// ToBeCompiled
        /// </summary>
        public virtual bool ToBeCompiled
        {
            get { return _ToBeCompiled; }
            set { _ToBeCompiled = value; }
        }

        /// <summary>
        /// Order in CDB
        /// </summary>
        public virtual int CDBOrder
        {
            get { return _CDBOrder; }
            set { _CDBOrder = value; }
        }

        /// <summary>
        /// Length (for Strings only)
        /// </summary>
        public virtual int Length
        {
            get { return _Length; }
            set { _Length = value; }
        }

        ///<summary>
        /// Value Type(ByteLen)
        ///</summary>
        public virtual BACnetTypes ValueType
        {
            get { return _ValueType; }
            set { _ValueType = value; }
        }

        ///<summary>
        /// ReferenceType
        ///</summary>
        public virtual BACnetPropertyReferenceType ReferenceType
        {
            get { return _ReferenceType; }
            set { _ReferenceType = value; }
        }

    }

    /// <summary>
    /// Members take implicit values 0, 1 and 2 in declaration order, so R is the default.
    /// </summary>
    public enum BACnetConformanceCode
    {
        R,
        W,
        O
    }

    /// <summary>
    /// Implicit values run from TEXTBOX = 0 to BUTTON = 4. Inserting a member mid-list shifts the
    /// number of every later member.
    /// </summary>
    public enum BACnetPropertyUIType
    {
        TEXTBOX,
        NUMERICBOX,
        LIST,
        CHECK,
        BUTTON
    }

    /// <summary>
    /// Implicit values: None = 0, UInt8 = 1, UInt16 = 2, UInt32 = 3, UInt64 = 4, String = 5, Enum =
    /// 6, Float = 7. The trailing comma adds no member.
    /// </summary>
    public enum BACnetTypes
    {
        None,
        UInt8,
        UInt16,
        UInt32,
        UInt64,
        String,
        Enum,
        Float,
    }

    /// <summary>
    /// Implicit values run from None = 0 to SVA = 10. For example, FXReference is 6 because six
    /// members precede it.
    /// </summary>
    public enum BACnetPropertyReferenceType
    {
        None,
        Constant,
        HwFlagsConstant,
        EventFlagsConstant,
        ObjectIdConstant,
        ObjectPropertyIdConstant,
        FXReference,
        SA,
        MSA,
        VA,
        SVA,
    }
}
