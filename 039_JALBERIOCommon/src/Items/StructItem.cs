using System;
using System.Collections.Generic;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// An item of a struct type: one field item per field of the type. Its value is made of the
    /// fields' values. An item of another type has no fields (null) and keeps its own value.
    /// </summary>
    [Serializable]
    public class StructItem : Item, IStructItem
    {
        FieldItems _fields;

        internal StructItem(StructType type, string name, int index)
            : this(type, name, index, null)
        {
        }

        /// <summary>
        /// An item of any type; only a struct type gives it fields.
        /// </summary>
        public StructItem(IType type, string name)
            : this(type, name, 0, null)
        {
        }

        public StructItem(IType type, string name, int index, IStructItem parent)
            : this(type, name, index, parent, true)
        {
        }

        /// <summary>
        /// Without createFields the item starts with no fields, for a derived item that builds its
        /// own.
        /// </summary>
        public StructItem(IType type, string name, int index, IStructItem parent, bool createFields)
            : base(type, name, index, parent)
        {
            if (type is IStructType)
                _fields = new FieldItems();
            int fieldIndex = 0;
            if (createFields && type is IStructType)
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
        /// Empties the fields, for a derived item that builds its own.
        /// </summary>
        protected void ClearFields()
        {
            if (_fields != null)
                _fields.Clear();
        }

        /// <summary>
        /// A struct type gets a field list (empty, for the derived item to fill), another type none.
        /// </summary>
        protected override void DoSetType(IType type)
        {
            base.DoSetType(type);
            if (!(type is IStructType))
                _fields = null;
            else if (_fields == null)
                _fields = new FieldItems();
        }

        /// <summary>
        /// Replaces the fields with the given ones, in their order, this item becoming their parent.
        /// </summary>
        public void SetFields(System.Collections.IEnumerable fields)
        {
            _fields = new FieldItems();
            foreach (IFieldItem field in fields)
            {
                field.Parent = this;
                field.Index = _fields.Count;
                _fields.Add(field);
            }
        }

        /// <summary>
        /// Null while a field has no value.
        /// </summary>
        public override IValue Value
        {
            get
            {
                if (!(Type is IStructType))
                    return base.Value;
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
                if (!(Type is IStructType))
                {
                    base.Value = value;
                    return;
                }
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
