using System;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;

namespace UIEditors.Tests
{
    // Small types, values and items of the JALBERIO.Common interfaces, as a device profile hands
    // them to the editors; the type info carries the editing kind.

    class Info : ITypeInfo
    {
        eEditingType m_editing;
        public Info(eEditingType editing) { m_editing = editing; }
        public int Id => 0;
        public int Priority => 0;
        public string DefaultStates => "";
        public eSchedulerType SchedulerType => eSchedulerType.NoScheduler;
        public eEditingType EditingType => m_editing;
        public int N2NativeRegion => 0;
        public byte Factor => 0;
    }

    abstract class TypeBase : IType, ISignalType
    {
        protected TypeBase(string id, eEditingType editing) { ID = id; Name = id; FieldName = id; Editing = editing; }
        public string Name { get; set; }
        public string FieldName { get; set; }
        public string ID { get; }
        public int Length { get; set; } = 2;
        public int NumericID => 0;
        public eEditingType Editing { get; set; }
        public virtual bool HasInvalid => false;
        public virtual IValue Invalid => null;
        public bool HasDefault => true;
        public IValue Default => GetDefault();
        public abstract IValue CreateValue(object parms);
        public virtual IValue GetDefault() => CreateValue(0);
        public ITypeInfo TypeInfo => new Info(Editing);
        public eChannelDirection Direction => eChannelDirection.Unspecified;
        public byte FwID => 0;
        public eChannelType ChannelType { get; set; }
        public string SignalName => Name;
    }

    abstract class ValueBase : IValue
    {
        protected ValueBase(IType type) { Type = type; }
        public IType Type { get; }
        public bool IsInvalid { get; set; }
        public bool IsDefault => false;
        public float ToSingle() => 0;
        public string Serialize() => ToString();
    }

    class NumType : TypeBase, INumericType
    {
        public NumType(string id, eEditingType editing, double min, double max) : base(id, editing)
        {
            Min = new NumValue(this, min);
            Max = new NumValue(this, max);
        }
        public eNativeType NativeType => eNativeType.UN2;
        public int Decimals => 0;
        public IQuantity Quantity => null;
        // An N2 type: the UoM manager gives it one adimensional unit.
        public IUnits UnitsOfMeasures => UoMManager.GetInstance().GetUoMList(this);
        public ICompatibleUnits CompatibleUnits => null;
        public INumericValue Max { get; }
        public INumericValue Min { get; }
        public override IValue CreateValue(object parms) => new NumValue(this, System.Convert.ToDouble(parms));
        public INumericValue CreateValue(double val) => new NumValue(this, val);
        public INumericValue CreateValue(int val) => new NumValue(this, val);
        public INumericValue CreateValue(string val) => new NumValue(this, double.Parse(val));
        public INumericValue CreateValue(object parms, eMeasureSystem system) => (INumericValue)CreateValue(parms);
        public INumericValue CreateValue(double val, eMeasureSystem system) => new NumValue(this, val);
        public INumericValue CreateValue(int val, eMeasureSystem system) => new NumValue(this, val);
        public INumericValue CreateValue(string val, eMeasureSystem system) => CreateValue(val);
        public double Convert(double value, eMeasureSystem from, eMeasureSystem to) => value;
        public string GetFormatString(eMeasureSystem sys) => "0";
        public double A_Coef => 1;
        public double B_Coef => 0;
        public double C_Coef => 0;
    }

    class NumValue : ValueBase, INumericValue
    {
        double m_value;
        public NumValue(IType type, double value) : base(type) { m_value = value; }
        public double InternalValue => m_value;
        public double PresentationValue => m_value;
        public eMeasureSystem System { get; set; }
        public IBaseUnit Unit => ((INumericType)Type).UnitsOfMeasures[System].Unit;
        public double ToNumeric() => m_value;
        public override string ToString() => m_value.ToString();
    }

    class State : NameValueCouple<int, string>, IState
    {
        public State(string name, int value) : base(name, value) { }
        // The text a state shows in a list is the one its type's CreateValue(string) reads back.
        public override string ToString() => Name;
    }

    class StateList : ReadOnlyList<IState>, IStates
    {
        public StateList(params IState[] states) : base(states) { }
        public IState GetStateByName(string name) => Find(s => s.Name == name);
        public IState GetStateByValue(int value) => Find(s => s.Value == value);
    }

    class EnumType : TypeBase, IEnumType
    {
        public EnumType(string id, eEditingType editing, params string[] names) : base(id, editing)
        {
            IState[] states = new IState[names.Length];
            for (int i = 0; i < names.Length; i++)
                states[i] = new State(names[i], i);
            States = new StateList(states);
        }
        public IStates States { get; }
        public override IValue CreateValue(object parms)
        {
            if (parms is IState)
                return CreateValue((IState)parms);
            if (parms is string)
                return CreateValue((string)parms);
            return CreateValue(Convert.ToInt32(parms));
        }
        // Day masks and other numbers without a named state still make a value.
        public IEnumValue CreateValue(int id) => new EnumValue(this, States.GetStateByValue(id) ?? new State(id.ToString(), id));
        public IEnumValue CreateValue(IState state) => new EnumValue(this, state);
        public IEnumValue CreateValue(string stateName) => new EnumValue(this, States.GetStateByName(stateName));
    }

    class EnumValue : ValueBase, IEnumValue
    {
        IState m_state;
        public EnumValue(IType type, IState state) : base(type) { m_state = state; }
        public IState ToState() => m_state;
        public int ToNumeric() => m_state.Value;
        public override string ToString() => m_state.Name;
    }

    class TextType : TypeBase, ITextType
    {
        public TextType(string id, int length) : base(id, eEditingType._TEXT) { Length = length; }
        public override IValue CreateValue(object parms) => CreateValue(parms.ToString());
        public ITextValue CreateValue(string val) => new TextValue(this, val);
        public override IValue GetDefault() => CreateValue("");
    }

    class TextValue : ValueBase, ITextValue
    {
        public TextValue(IType type, string text) : base(type) { ValueAsString = text; }
        public string ValueAsString { get; }
    }

    class StructType : TypeBase, IStructType
    {
        public StructType(string id, eEditingType editing, params IType[] fields) : base(id, editing)
        {
            Fields = new ReadOnlyList<IType>(fields);
        }
        public bool IsArray => false;
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IType> Fields { get; }
        public override IValue CreateValue(object parms) => new StructValue(this, (IEnumerable)parms);
        public IStructValue CreateValue(IEnumerable<IValue> val) => new StructValue(this, val);
        public IStructValue CreateValue(IValue[] values) => new StructValue(this, values);
        public IStructValue CreateValue(IArrayValue value) => new StructValue(this, value);
        public override IValue GetDefault()
        {
            List<IValue> values = new List<IValue>();
            foreach (IType field in Fields)
                values.Add(field.GetDefault());
            return new StructValue(this, values);
        }
    }

    class StructValue : ValueBase, IStructValue
    {
        public StructValue(IType type, IEnumerable values) : base(type) { Fields = new ReadOnlyList<IValue>(values); }
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IValue> Fields { get; }
    }

    class Item : IFieldItem
    {
        IValue m_value;
        public Item(string name, IType type) { Name = name; Type = type; }
        public string Name { get; set; }
        public bool EditableName => false;
        public virtual IValue Value { get { return m_value; } set { m_value = value; } }
        public bool ReadOnly { get; set; }
        public IType Type { get; set; }
        public bool FixedType => true;
        public string Key { get; set; }
        public IType TypeOverride { get; set; }
        public void ResetToInvalid() { }
        public void ResetToDefault() { }
        public event ValueChangedHandler ValueChanged { add { } remove { } }
        public bool IsLeaf => !(this is IStructItem);
        public int Index { get; set; }
        public IStructItem Parent { get; set; }
        public short Offset { get; set; }
    }

    /// <summary>
    /// A struct item with one field item per field of its type; its value is made of theirs.
    /// </summary>
    class StructItem : Item, IStructItem
    {
        FieldItems m_fields = new FieldItems();
        public StructItem(string name, IStructType type) : base(name, type)
        {
            foreach (IType field in type.Fields)
            {
                Item fieldItem = (field is IStructType) ? new StructItem(field.FieldName, (IStructType)field) : new Item(field.FieldName, field);
                fieldItem.Parent = this;
                m_fields.Add(fieldItem);
            }
            Value = type.GetDefault();
        }
        public IFieldItems Fields => m_fields;
        public IItem RetrieveRoot() => Parent == null ? this : Parent.RetrieveRoot();
        public override IValue Value
        {
            get
            {
                List<IValue> values = new List<IValue>();
                foreach (IFieldItem field in m_fields)
                    values.Add(field.Value);
                return ((IStructType)Type).CreateValue(values);
            }
            set
            {
                for (int i = 0; i < m_fields.Count; i++)
                    m_fields[i].Value = ((IStructValue)value).Fields[i];
            }
        }
    }

    class FieldItems : ReadOnlyList<IFieldItem>, IFieldItems
    {
        public IFieldItem this[string key] => Find(f => f.Name == key);
        public void Add(IFieldItem item) => m_innerList.Add(item);
        public void Clear() => m_innerList.Clear();
    }
}
