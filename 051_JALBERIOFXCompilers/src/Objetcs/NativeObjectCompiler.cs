using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using ByteArray = JALBERIO.FX.Common.Database.DBTable.ByteArray;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Objetcs
{
    /// <summary>
    /// Defines the Native Object compiler.
    /// </summary>
    public class NativeObjectCompiler : ObjectCompiler
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NativeObjectCompiler"/> class.
        /// </summary>
        public NativeObjectCompiler()
        {
        }

        /// <summary>
        /// Compiles the specified object.
        /// </summary>
        /// <param name="obj">The object to compile.</param>
        /// <returns>The compiler result.</returns>
        public override ByteArray Compile(IAppObject obj)
        {
            // The buffer is sized to the firmware CDB dimension. Offsets are shifted by 3 past
            // byte 0 and the 2-byte FwID.
            ByteArray reader = new ByteArray(obj.FwDimension.CDB);

            // Byte 0 keeps only the low byte of the CDB size.
            reader[0] = (byte)obj.FwDimension.CDB;

            byte[] values = System.BitConverter.GetBytes((obj as INativeObject).FwID);
            values = BaseConverter.SwapBytes(values);

            reader.CopyRange(1, values);

            if (obj.Inputs != null)
                    foreach (IInput input in obj.Inputs)
                        reader.CopyRange((3 + input.FWInfo.Offset), input.FWInfo.Raw);

            if (obj.Attributes != null)
                foreach (IAttribute att in obj.Attributes)
                    if (att.FWInfo != null)
                    {
                        values = att.GetRawValue();

                        // Raw is cleared whole before the copy.
                        System.Array.Clear(att.FWInfo.Raw, 0, att.FWInfo.Size);

                        // Throws if the raw value is longer than Raw.
                        values.CopyTo(att.FWInfo.Raw, 0);

                        reader.CopyRange((3 + att.FWInfo.Offset), att.FWInfo.Raw);
                    }

            return reader;
        }

        /// <summary>
        /// Returns the Attribute value for field.
        /// </summary>
        /// <param name="field">The field.</param>
        /// <returns>Attribute value for field is the specified field is not an IStructType; otherwise null.</returns>
        private static byte[] GetAttFieldValue(IFieldItem field)
        {
            // Returns the raw value for a non-struct field.
            if (!(field.Type is IStructType))
                return Converter.ValueToRaw(field, true);
            else
            {
                // A struct field calls itself again with the same argument, which recurses with no
                // end.
                GetAttFieldValue(field);
                return null;
            }
        }

    }
}
