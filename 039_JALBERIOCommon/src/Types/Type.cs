/*
 * Describes a type by name and length, hands id, name and the invalid and default values to the
 * base, and records region and factor in m_typeInfo. fixTypes points those values back at this
 * type, and N2TypeRegion turns the native type found from name and length into a region code.
 */
using System;

namespace JALBERIO.Common.Types
{
    [Serializable]
    public abstract class Type : AbstractType
    {
        int     _lenght;
        string  _typeName = "";

        public Type(string id, string typeName, string name, byte factor, byte N2Region, int length, IValue invalidValue, IValue defaultValue)
            : base(id, name, invalidValue, defaultValue)
        {
            _typeName = typeName;
            _lenght = length;
			m_typeInfo.N2NativeRegion = (int)N2Region;
			m_typeInfo.Factor = factor;
        }
		internal void setFieldName(string name)
		{
            this._fieldName = name;
		}
		/// <summary>
		/// Both values are cast to Value, so they must be Value subclasses or the cast throws
		/// InvalidCastException.
		/// </summary>
		virtual internal void fixTypes()
		{
            if (HasInvalid)
            {
                ((Value)Invalid).setType(this);
            }
            if (HasDefault)
            {
                ((Value)Default).setType(this);
            }
		}
		internal int N2TypeRegion
		{
			get
			{
				int N2Region=0;

				// Only Float and UN1 get their own regions; every other native type falls to
				// TYPE_EcfType.
				switch(TypeBuilder.GetNativeType(_typeName, (Int16)_lenght))
				{
					case (eNativeType.Float):
						N2Region = (int)eN2Region.TYPE_Float;
						break;
					case (eNativeType.UN1):
						N2Region = (int)eN2Region.TYPE_Unsigned8;
						break;
					default:
						N2Region = (int)eN2Region.TYPE_EcfType;
						break;
				}

				return N2Region;
			}
		}

        public string TypeName
        {
            get { return _typeName; }
        }

        public override int Length
        {
            get { return _lenght; }
        }
    }
}
