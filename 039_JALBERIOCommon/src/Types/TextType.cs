/*
 * Defines fixed-length text values and moves them to and from byte streams as ASCII padded with
 * zeros. Values are built through CreateValue(string), and a null parameter becomes empty text.
 * Neither the mode nor the reverse flag changes the byte layout.
 */
using System;
using System.IO;
using System.Text;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A fixed-length text type; values travel as ASCII padded with zeros to the type's length.
    /// </summary>
    [Serializable]
    public class TextType : Type, ITextType
    {
        internal TextType(string id, string typeName, string name, byte factor, byte N2Region, int length, ITextValue invalidValue, ITextValue defaultValue)
            : base(id, typeName, name, factor, N2Region, length, invalidValue, defaultValue)
        {
        }

        public ITextValue CreateValue(string val)
        {
            return new TextValue(this, val);
        }

        protected internal override IValue create(object parms)
        {
            // Any non-null parameter is turned into text through its ToString.
            return CreateValue(parms == null ? "" : parms.ToString());
        }

        protected internal override IValue DoCreateDefaultValue()
        {
            return CreateValue("");
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
        {
            Serialize(outputStream, val, mode, false);
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
        {
            // A new buffer starts as all zeros, so a null value writes Length zero bytes.
            byte[] bytes = new byte[Length];
            if (val != null)
            {
                byte[] text = Encoding.ASCII.GetBytes(((ITextValue)val).ValueAsString);
                // Text longer than Length is cut; for example, "ABCDE" with Length 3 writes "ABC".
                // Encoding.ASCII turns non-ASCII characters into '?'.
                Array.Copy(text, bytes, Math.Min(text.Length, bytes.Length));
            }
            outputStream.Write(bytes, 0, bytes.Length);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
        {
            return Deserialize(inputStream, mode, false);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
        {
            byte[] bytes = new byte[Length];
            int read = inputStream.Read(bytes, 0, bytes.Length);
            // The text ends at the first zero byte among the bytes read, or at the read count when
            // there is none.
            int end = Array.IndexOf(bytes, (byte)0, 0, read);
            if (end < 0)
                end = read;
            return CreateValue(Encoding.ASCII.GetString(bytes, 0, end));
        }
    }
}
