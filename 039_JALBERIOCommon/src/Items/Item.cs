using System;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// A named value of a type. Inside a struct item it is a field: it knows its parent and its
    /// position there.
    /// </summary>
    [Serializable]
    public class Item : IFieldItem
    {
        string _name;
        string _key;
        IType _type;
        IType _typeOverride;
        IValue _value;
        bool _readOnly;
        int _index;
        IStructItem _parent;
        short _offset;
        bool _hasFixedType;

        public event ValueChangedHandler ValueChanged;

        /// <summary>
        /// The item starts with its type's default value.
        /// </summary>
        public Item(IType type, string name)
            : this(type, name, 0, null)
        {
        }

        public Item(IType type, string name, int index, IStructItem parent)
        {
            _type = type;
            _name = name;
            _key = name;
            _index = index;
            _parent = parent;
            if (type != null)
                _value = type.GetDefault();
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// The name, preceded by the parent's complete name for a field: "AHU1.Temp.High".
        /// </summary>
        public virtual string CompleteName
        {
            get { return _parent is Item ? ((Item)_parent).CompleteName + "." + _name : _name; }
        }

        /// <summary>
        /// A field takes its name from the struct, so only a root item can be renamed.
        /// </summary>
        public bool EditableName
        {
            get { return _parent == null; }
        }

        public virtual IValue Value
        {
            get { return _value; }
            set
            {
                _value = value;
                OnValueChanged(value);
            }
        }

        public bool ReadOnly
        {
            get { return _readOnly; }
            set { _readOnly = value; }
        }

        public virtual IType Type
        {
            get { return _type; }
            set { DoSetType(value); }
        }

        /// <summary>
        /// Sets the type; a derived item extends it to rebuild what depends on the type.
        /// </summary>
        protected virtual void DoSetType(IType type)
        {
            _type = type;
        }

        /// <summary>
        /// A field's type is fixed by its struct.
        /// </summary>
        public bool FixedType
        {
            get { return _parent != null; }
        }

        public virtual string Key
        {
            get { return _key; }
            set { _key = value; }
        }

        /// <summary>
        /// True when the item's type may not be changed by the user.
        /// </summary>
        public bool HasFixedType
        {
            get { return _hasFixedType; }
            set { _hasFixedType = value; }
        }

        public IType TypeOverride
        {
            get { return _typeOverride; }
            set { _typeOverride = value; }
        }

        public virtual void ResetToInvalid()
        {
            Value = _type.Invalid;
        }

        public virtual void ResetToDefault()
        {
            Value = _type.GetDefault();
        }

        public bool IsLeaf
        {
            get { return !(_type is IStructType); }
        }

        public int Index
        {
            get { return _index; }
            set { _index = value; }
        }

        public IStructItem Parent
        {
            get { return _parent; }
            set { _parent = value; }
        }

        /// <summary>
        /// The byte position of this field in its parent: the lengths of the fields before it, added
        /// to the offset set on the item (0 unless set).
        /// </summary>
        public short Offset
        {
            get
            {
                short offset = _offset;
                if (_parent != null)
                {
                    foreach (IFieldItem field in _parent.Fields)
                    {
                        if (field.Index < _index)
                            offset += (short)field.Type.Length;
                    }
                }
                return offset;
            }
            set { _offset = value; }
        }

        protected void OnValueChanged(IValue newValue)
        {
            if (ValueChanged != null)
                ValueChanged(this, newValue);
        }
    }
}
