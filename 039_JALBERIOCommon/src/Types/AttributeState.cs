using System;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A state of a behavior attribute. Its value names the SNVT the attribute selects; the raw
    /// value is that SNVT's factor, the index the state's position in the attribute.
    /// </summary>
    [Serializable]
    public class AttributeState : State, IAttributeState
    {
        byte _rawValue;
        byte _index;
        string _differentialTypeID;

        public AttributeState(string name, short val, byte rawValue, byte index, string differentialTypeID)
            : base(name, val)
        {
            _rawValue = rawValue;
            _index = index;
            _differentialTypeID = differentialTypeID;
        }

        public string TypeID
        {
            get { return Value.ToString(); }
        }

        public string DifferentialTypeID
        {
            get { return _differentialTypeID; }
        }

        public byte RawValue
        {
            get { return _rawValue; }
        }

        public byte Index
        {
            get { return _index; }
        }
    }
}
