using System;

namespace JALBERIO.CommPro.Device.Motorola
{
    /// <summary>
    /// An S1 record has a 16-bit address: the 2 count characters come first, then 4 address
    /// characters, then the data, then the 2 checksum characters.
    /// </summary>
    internal class S1Record : SRecord
    {
        /// <summary>
        /// The data length is worked out from the line length, not from the count byte. For
        /// example, a 16-character remainder gives 16 - 8 = 8 data characters, which is 4 bytes.
        /// </summary>
        public S1Record(string record)
            : base(record)
        {
            //Set the address string.
            this._addressStr = record.Substring(2, 4);

            //Retrive the address.
            this._address = Int32.Parse(record.Substring(2, 4), System.Globalization.NumberStyles.HexNumber);

            //Retrive the data.
            this._data = record.Substring(6, this._length - 8);
        }

        /// <summary>
        /// Gets a value that reprsents the type of the Motorola record.
        /// </summary>
        public override ushort SType
        {
            get
            {
                //Retrive the type as an integer.
                return 0x5331;//S1 in hex.
            }
        }//public ushort SType...

    }//public class S1Record : SRecord...
}//namespace JALBERIO.CommPro.Device.Motorola...
