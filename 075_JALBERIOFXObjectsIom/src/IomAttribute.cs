/*
 * Defines an attribute of an Iom object that carries a type, a value, a logical address, a
 * permanent-input flag and a connection flag. The first constructor hands the type to the base
 * class and builds the value by parsing a string. The second constructor sets the type itself
 * through DoSetType, which for a struct type also builds one field item per member, and then takes
 * a value that is already built. IomObjectManager uses the second constructor only for type id
 * 10195.
 */
using System;
using JALBERIO.FX;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Objects.Iom
{
    public class IomAttribute : Attribute
    {
        string _logicalAddress;
        bool _mappedOnPermanentInput;
        bool m_bIsConnected;
        /// <summary>
        /// The base receives the type, and strValue is parsed by that type's CreateValue. The
        /// explicit cast to Value throws InvalidCastException if CreateValue returns some other
        /// IValue.
        /// </summary>
        public IomAttribute(string strName, JALBERIO.Common.Types.Type oSnvtType, bool isPermanent, string logicalAddress, String strValue):
            base(strName, oSnvtType, true, null)
        {
            _logicalAddress = logicalAddress;
            _mappedOnPermanentInput = isPermanent;
            base.Value = (Value)oSnvtType.CreateValue(strValue);
        }
        /// <summary>
        /// Used when the caller has already built the value. DoSetType runs before the value is
        /// assigned, so the type and any struct field items are in place first.
        /// </summary>
        public IomAttribute(String strName, JALBERIO.Common.Types.Type oSnvtType, bool isPermanent, IValue val, string logicalAddress, string strValue) : base(strName, true, null)
        {
            this.DoSetType(oSnvtType);
            // The `as` operator leaves Value null when val is not a Value.
            base.Value = val as Value;
            _mappedOnPermanentInput = isPermanent;
            _logicalAddress = logicalAddress;
        }
        #region Properties
        public bool MappedOnPermanentInput
        {
            get { return _mappedOnPermanentInput; }
        }
        public string LogicalAddress
        {
            get { return _logicalAddress; }
        }

        public bool IsConnected
        {
            get { return m_bIsConnected; }
            set { m_bIsConnected = value; }
        }
        #endregion

        /// <summary>
        /// Stores the type. When it is a StructType, the field list is replaced with one item per
        /// member, numbered from 0 in member order. Nested struct members become StructItem and all
        /// others become plain Item. For example, a struct with members a and b gives items 0 and
        /// 1. A non-struct type leaves the field list unchanged.
        /// </summary>
        protected virtual void DoSetType(IType type)
        {
            Type = type as JALBERIO.Common.Types.Type;

            if (type is StructType)
            {
                StructType st = (StructType)type;
                System.Collections.Generic.List<Item> _fields = new System.Collections.Generic.List<Item>(st.Fields.Count);
                int count = 0;
                foreach (JALBERIO.Common.Types.Type fi in st.Fields)
                {
                    Item item = null;
                    if (fi is StructType)
                    {
                        item =
                            new StructItem(fi, fi.FieldName, count++, this);
                    }
                    else
                    {
                        item =
                            new Item(fi, fi.FieldName, count++, this);
                    }
                    _fields.Add(item);
                }
                SetFields(_fields);
            }
        }

    }
}
