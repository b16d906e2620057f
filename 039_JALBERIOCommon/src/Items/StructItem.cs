using System;
using System.Collections.Generic;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// An item of a struct type: one field item per field of the type. Its value is made of the
    /// fields' values.
    /// </summary>
    [Serializable]
    public class StructItem : Item, IStructItem
    {
        FieldItems _fields;

        internal StructItem(StructType type, string name, int index)
            : this(type, name, index, null)
        {
        }

        public StructItem(IType type, string name, int index, IStructItem parent)
            : base(type, name, index, parent)
        {
            _fields = new FieldItems();
            int fieldIndex = 0;
            foreach (IType fieldType in ((IStructType)type).Fields)
            {
                if (fieldType is IStructType)
                    _fields.Add(new StructItem(fieldType, fieldType.FieldName, fieldIndex++, this));
                else
                    _fields.Add(new Item(fieldType, fieldType.FieldName, fieldIndex++, this));
            }
        }

        public IFieldItems Fields
        {
            get { return _fields; }
        }

        /// <summary>
        /// Null while a field has no value.
        /// </summary>
        public override IValue Value
        {
            get
            {
                if (_fields == null)
                    return null;
                List<IValue> values = new List<IValue>();
                foreach (IFieldItem field in _fields)
                {
                    if (field.Value == null)
                        return null;
                    values.Add(field.Value);
                }
                return ((IStructType)Type).CreateValue(values);
            }
            set
            {
                IStructValue structValue = value as IStructValue;
                if (structValue != null && _fields != null)
                {
                    for (int i = 0; i < _fields.Count && i < structValue.Fields.Count; i++)
                        _fields[i].Value = structValue.Fields[i];
                }
                OnValueChanged(value);
            }
        }

        public IItem RetrieveRoot()
        {
            IItem root = this;
            while (root is IFieldItem && ((IFieldItem)root).Parent != null)
                root = ((IFieldItem)root).Parent;
            return root;
        }
    }
}
