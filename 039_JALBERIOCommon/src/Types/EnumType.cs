/*
 * Defines an enumerated variable type whose values are drawn from a set of states, and converts
 * between states, integers, strings, enum members and single bytes. Each creation path ends in
 * CreateValue(IState): an integer is looked up by state value, a string is parsed to an integer
 * first, and create dispatches on the parameter's runtime type. A state outside the set yields the
 * type's invalid value when it has one, otherwise a TypesException. Serialization writes one byte
 * per value, and only the default and two UDP byte modes carry the state's value.
 */
using System;
using System.IO;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;

namespace JALBERIO.Common.Types
{
    [Serializable]
    public class EnumType : Type, IEnumType
    {
        private IStates _states;

        /// <summary>
        /// The states object must be a States instance, because the methods below cast it and the
        /// cast throws for any other IStates implementation.
        /// </summary>
        internal EnumType(string id, string typeName, string name, byte factor, byte N2Region, int length, IEnumValue invalidValue, IEnumValue defaultValue, IStates states)
            : base(id, typeName, name, factor, N2Region, length, invalidValue, defaultValue)
        {
            _states = states;
        }

        /// <summary>
        /// Uses an empty type name, zero factor and region, and a length of 1, which matches the
        /// single byte written by Serialize.
        /// </summary>
        internal EnumType(string id, string name, IEnumValue invalidValue, IEnumValue defaultValue, IStates states)
            : this(id, "", name, 0x00, 0x00, 1, invalidValue, defaultValue, states)
        {
        }

        public IStates States { get { return this._states; } }
        public new IEnumValue Invalid { get { return (IEnumValue)base.Invalid; } }
        public new IEnumValue Default { get { return (IEnumValue)base.Default; } }

        public IEnumValue CreateValue(Object parms)
        {
            return (IEnumValue)create(parms);
        }

        public IEnumValue CreateValue(int id)
        {
            IState s = null;
            States l = (States)_states;
            // Whatever the lookup returns for an unknown id still passes through the membership
            // check in CreateValue(IState).
            s = l.GetStateByValue(id);
            return CreateValue(s);
        }

        public IEnumValue CreateValue(IState state)
        {
            EnumValue v = null;
            EnumValue iV = null;

            States l = (States)_states;

            if (state != null && l.Contains(state))
            {
                v = new EnumValue(this, state);
                // The temporary value exists only for comparison with Invalid and Default; the
                // returned value is rebuilt carrying both flags.
                bool isI = HasInvalid && ((EnumValue)Invalid == v);
                bool isD = HasDefault && ((EnumValue)Default == v);
                iV = new EnumValue(this, state, isI, isD);
            }
            else if (HasInvalid)
            {
                // A null or foreign state returns the shared invalid instance itself, not a new
                // value.
                iV = (EnumValue)Invalid;
            }
            else
            {
                throw new TypesException("The value is not a valide state for the variable type " + Name);
            }

            return iV;
        }

        public IEnumValue CreateValue(string state)
        {
            return parse(state);
        }

        protected internal override IValue create(Object parms)
        {
            IValue val = null;

            States l = (States)_states;

            if (parms is IState)
            {
                val = CreateValue(parms as IState);
            }
            else if (parms is int)
            {
                val = CreateValue((int)parms);
            }
            else if (parms is String)
            {
                val = CreateValue(parms as String);
            }
            else if (parms is Enum)
            {
                // The enum member is converted to its integer, so a member equal to 3 selects the
                // state whose value is 3.
                val = CreateValue(Convert.ToInt32(parms as Enum));
            }
            else
            {
                throw new TypesException("The parameter of CreateValue is not compatible with IEnumValue.");
            }

            return val;
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
        {
            // The reverse flag has no effect on a single byte.
            Serialize(outputStream, val, mode, false);
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
        {
            byte value = 0x00;

            if (val == null)
            {
                // A null value is written as the invalid value's state.
                val = GetInvalid();
            }

            IEnumValue iEnumValue = (IEnumValue)val;
            IState state = iEnumValue.ToState();

            // In the default unchecked context only the low byte is kept, so state values above
            // 255 do not round-trip.
            byte stateValue = (byte)(state.Value);

            switch (mode)
            {
                case eSerializedFormat.Default:
                case eSerializedFormat.UDPArrayByteMSB:
                case eSerializedFormat.UDPStandardByteMSB:
                    value = stateValue;
                    break;
            }

            // Any mode other than the plain and the two UDP byte modes writes 0.
            outputStream.WriteByte(value);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
        {
            return Deserialize(inputStream, mode, false);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
        {
            IValue val = null;
            // ReadByte gives -1 at end of stream, and that -1 is then looked up as a state value.
            int readValue = inputStream.ReadByte();

            switch (mode)
            {
                case eSerializedFormat.Default:
                case eSerializedFormat.UDPArrayByteMSB:
                case eSerializedFormat.UDPStandardByteMSB:
                    val = CreateValue(readValue);
                    break;
            }

            // The other modes return null without error, even though a byte has already been consumed.
            return val;
        }

        protected internal override IValue DoCreateDefaultValue()
        {
            IValue val = null;
            // The default is the first state in the set; an empty set gives a null default.
            if (_states.Count > 0)
            {
                val = CreateValue(_states[0]);
            }
            return val;
        }

        private IEnumValue parse(string value)
        {
            String str = "";
            IEnumValue val = null;

            // "(3,ON)" loses its parentheses to become "3,ON", and the part before the first
            // comma, "3", is the number used; a bare "3" is used as it is.
            if (value.StartsWith("(") && value.EndsWith(")"))
            {
                value = value.Replace("(", "");
                value = value.Replace(")", "");
                String[] sTab = value.Split(',');
                str = sTab[0];
            }
            else
            {
                str = value;
            }

            // Any failure here, including a TypesException from CreateValue for an unknown state,
            // is replaced by the generic format error.
            try
            {
                val = CreateValue(int.Parse(str));
            }
            catch (Exception)
            {
                throw new TypesException("Invalid string format for EnumType");
            }

            return val;
        }
    }
}
