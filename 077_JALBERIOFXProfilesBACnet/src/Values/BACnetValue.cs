/*
 * Builds the editor-facing value and range for one BACnet property. The constructor copies the
 * property's text into both the current value and the default. When compile qualifiers exist, it
 * then picks a CLR type with that type's own bounds. The internal setters can later replace the
 * default, Min or Max. Only Value can be changed from outside the assembly.
 */
using System;

using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet.Values
{
    /// <summary>
    /// Value of a design property, kept as text, with the default and the range the editor
    /// offers; the range follows the compile value type until a property sets its own (a text's
    /// Min is its least length, which 086 reads as a number).
    /// </summary>
    [Serializable]
    public class BACnetValue
    {
        private string _value;
        private string _default;
        /// <summary>
        /// Stays empty unless a numeric value type or _setMax replaces it.
        /// </summary>
        private string _max = string.Empty;
        /// <summary>
        /// Applies to a property that has no compile qualifiers or a value type not matched below.
        /// </summary>
        private string _min = "0";
        private Type _type = typeof(string);

        internal BACnetValue(BACnetProperty bacnetProp)
        {
            _value = bacnetProp.Value;
            _default = bacnetProp.Value;

            // Without qualifiers, Type stays string, Min "0" and Max empty.
            if (bacnetProp.CompileQualifiers != null)
            {
                switch (bacnetProp.CompileQualifiers.ValueType)
                {
                    case BACnetTypes.UInt8:
                    // An enum uses the byte range, so UInt8 and Enum both give Type byte, Min "0"
                    // and Max "255".
                    case BACnetTypes.Enum:
                        _setRange(typeof(byte), byte.MinValue.ToString(), byte.MaxValue.ToString());
                        break;
                    case BACnetTypes.UInt16:
                        _setRange(typeof(ushort), ushort.MinValue.ToString(), ushort.MaxValue.ToString());
                        break;
                    case BACnetTypes.UInt32:
                        _setRange(typeof(uint), uint.MinValue.ToString(), uint.MaxValue.ToString());
                        break;
                    case BACnetTypes.UInt64:
                        _setRange(typeof(ulong), ulong.MinValue.ToString(), ulong.MaxValue.ToString());
                        break;
                    case BACnetTypes.Float:
                        // float.MinValue is the most negative finite float, not the smallest
                        // positive one, so the float range is symmetric around zero.
                        _setRange(typeof(float), float.MinValue.ToString(), float.MaxValue.ToString());
                        break;
                }
            }
        }

        private void _setRange(Type type, string min, string max)
        {
            _type = type;
            _min = min;
            _max = max;
        }

        public string Value
        {
            get { return _value; }
            set { _value = value; }
        }

        public string Default
        {
            get { return _default; }
        }

        public string Max
        {
            get { return _max; }
        }

        public string Min
        {
            get { return _min; }
        }

        public Type Type
        {
            get { return _type; }
        }

        /// <summary>
        /// The internal setters replace only the text they name; Type keeps what the constructor
        /// chose.
        /// </summary>
        internal void _setDefault(string value)
        {
            _default = value;
        }

        internal void _setMax(string value)
        {
            _max = value;
        }

        internal void _setMin(string value)
        {
            _min = value;
        }
    }
}
