/*
 * A signal type whose values come from a fixed set of states, each stored on a stream as one byte.
 * Every CreateValue overload ends in CreateValue(IState), which accepts only states in this type's
 * States and marks the result as invalid or default. create picks an overload from the runtime
 * type of its argument, and parse turns text such as "1" or "(1,On)" into a state number.
 * Deserialize reads one byte and sends it through CreateValue(int), so it is checked in the same
 * way.
 */
using System;
using System.IO;

using JALBERIO.Common.Types;
using JALBERIO.Common.Types.UI;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Signals;

namespace JALBERIO.Common.Types.Signals
{
	[Serializable]
	public class DigitalType : SignalType, IEnumType
	{
		#region Variables
		private States _states;
		#endregion

		#region Constructors and destructor
		internal DigitalType ( string sID, States states ) : base(sID)
		{
			// Set first because DoCreateDefaultValue and CreateValue, called below, both read
			// _states.
			_states = states;

			// These flags are set before DoCreateDefaultValue because it goes through CreateValue, which
			// reads them. The default is the first state, or none when States is empty.
			_invalidValue = null;
			_hasInvalid = false;

			_defaultValue = DoCreateDefaultValue();
			// HasDefault is false only when States is empty, because DoCreateDefaultValue then
			// returns null.
			_hasDefault = (_defaultValue != null);
		}
		#endregion

		#region Public properties

		/// <summary>
		/// This method returns the length of data for this type
		/// </summary>
		/// <returns>int</returns>
		public override int Length
		{
			get { return 1; }
		}
		
		public States States
		{
			get	{ return _states; }
		}

		public override eChannelType ChannelType
		{
			get { return eChannelType.Digital; }
		}

		public override string SignalName
		{
			get { return ID; }
		}

		/// <summary>
		/// Linear search by numeric value that returns the first match or null; with Off=0 and
		/// On=1, val 1 returns On and val 2 returns null.
		/// </summary>
		public State CurrentState ( short val )
		{
			foreach ( State state in _states )
			{
				if ( state.Value == (int)val )
				{
					return state;
				}
			}

			return null;
		}

		#endregion

		#region Serialize - Deserialize

		#region Serialize methods

		/// <summary>
		/// This method writes the state value of an IValue to the stream as a single byte.
		/// </summary>
		/// <param name="val">IValue</param>
		public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
		{
			Serialize(outputStream, val, mode, false);
		}
		
		public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
		{
			// The state's Value is cast to byte, so only values 0 to 255 are written unchanged;
			// mode and reverse have no effect on a single byte.
			byte b = (byte)((IEnumValue)val).ToState().Value;
			outputStream.WriteByte(b);
		}
		
		#endregion

		#region Deserialize methods

		/// <summary>
		/// This method reads a single byte from the stream into an IValue.
		/// </summary>
		/// <returns>IValue</returns>
		public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
		{
			return Deserialize(inputStream, mode, false);
		}

		public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
		{
			// ReadByte gives -1 at end of stream, and that -1 is passed to CreateValue as it is.
			int val = inputStream.ReadByte();
			return CreateValue(val);
		}

		#endregion

		#endregion

		#region IType implementation

		#region IType Creators & Serializers
		/// <summary>
		/// Checks run in this order: IState, int, string, then any Enum converted to its int value;
		/// any other argument throws TypesException.
		/// </summary>
		protected internal override IValue create(object parms)
		{
			IValue v = null;

			if	(parms is IState)	
				v = CreateValue((IState)parms);	
			else if (parms is int)	
				v = CreateValue((int)parms);		
			else if (parms is string)	
				v = CreateValue(parms as string);
			else if	(parms is Enum)
			{
				v = CreateValue(Convert.ToInt32(parms));
			}
			else
				throw new JALBERIO.Common.Exceptions.TypesException("The parameter of CreateValue is not compatible with IEnumValue.");

			return v;
		}
		#endregion

		#region IType's getters
		/// <summary>
		/// The default is the first state in States, so the order in which states are added decides
		/// it.
		/// </summary>
		protected internal override IValue DoCreateDefaultValue()
		{
			IValue v = null;

			if (_states.Count > 0)
				v = CreateValue(_states[0]);

			return v;
		}

		#endregion

		public IEnumValue Invalid
		{
			get	{ return (IEnumValue)base.Invalid; }
		}

		public IEnumValue Default
		{
			get
			{
				return (IEnumValue)base.Default;
			}
		}
		#endregion

		#region IEnumType implementation
		IStates IEnumType.States
		{
			get	{ return _states; }
		}

		public IEnumValue CreateValue(object parms)
		{
			return (IEnumValue)create(parms);
		}
		/// <summary>
		/// GetState resolves the number, and CreateValue(IState) throws OutOfRangeException when
		/// the result is null or not in this type's States.
		/// </summary>
		public IEnumValue CreateValue(int id)
		{
			IState state = null;

			States states = _states;
			state = states.GetState((int)id);
			return CreateValue(state);
		}

		public IEnumValue CreateValue(IState state)
		{
			EnumValue retVal = null;
			EnumValue baseValue = null;
			States states = _states;

			if (state != null && states.Contains(state))
			{
				// baseValue is built only for the comparisons with Invalid and Default; the value
				// returned carries the flags found here.
				baseValue = new EnumValue(this, state);
				bool isInvalid = (HasInvalid && (EnumValue)Invalid == baseValue);
				bool isDefault = (HasDefault && (EnumValue)Default == baseValue);
				retVal = new EnumValue(this, state, isInvalid, isDefault);
			}
			else
				throw new OutOfRangeException("The value is not a valide state for this variable type.");

			return retVal;
		}

		public IEnumValue CreateValue(string stateVal)
		{
			return parse(stateVal);
		}
		#endregion

		#region Private methods

		/// <summary>
		/// This method creates an eValue from a string definition.
		/// </summary>
		/// <param name="value">string</param>
		/// <returns>IValue</returns>
		private IEnumValue parse(string value)
		{
			string strVal = "";
			IEnumValue val = null;

			// For "(3,On)" the parentheses are removed and the first comma field "3" is used; a
			// string without both parentheses is parsed whole.
			if (value.StartsWith("(") && value.EndsWith(")"))
			{
				value = value.Replace("(", "");
				value = value.Replace(")", "");
				string[] state = value.Split(',');
				strVal = state[0];
			}
			else
				strVal = value;

			// Both a non-numeric string and a number with no matching state land here and become
			// the same TypesException.
			try
			{
				val = CreateValue(int.Parse(strVal));
			}
			catch
			{
				throw new TypesException("Invalid string format for DigitalType");
			}

			return val;
		}
		#endregion

	}
}
