using System;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A value of an enumerated type: one of the type's states.
    /// </summary>
    [Serializable]
    public class EnumValue : Value, IEnumValue
    {
        IState _state;

        /// <summary>
        /// A value built before its type; Type.fixTypes sets the type afterwards.
        /// </summary>
        internal EnumValue(IState state)
            : base(null)
        {
            _state = state;
        }

        internal EnumValue(IType type, IState state)
            : base(type)
        {
            _state = state;
        }

        internal EnumValue(IType type, IState state, bool invalid, bool def)
            : base(type, invalid, def)
        {
            _state = state;
        }

        public IState ToState()
        {
            return _state;
        }

        public int ToNumeric()
        {
            return _state.Value;
        }

        public override float ToSingle()
        {
            return _state.Value;
        }

        public override string Serialize()
        {
            return _state.ToString();
        }

        public override string ToString()
        {
            return _state.ToString();
        }

        /// <summary>
        /// Two enum values are equal when their states have the same value.
        /// </summary>
        public static bool operator ==(EnumValue v1, EnumValue v2)
        {
            if (ReferenceEquals(v1, v2))
                return true;
            if (ReferenceEquals(v1, null) || ReferenceEquals(v2, null))
                return false;
            return v1._state.Value == v2._state.Value;
        }

        public static bool operator !=(EnumValue v1, EnumValue v2)
        {
            return !(v1 == v2);
        }

        public override bool Equals(object obj)
        {
            return (obj as EnumValue) == this;
        }

        public override int GetHashCode()
        {
            return _state.Value;
        }
    }
}
