using System;

namespace JALBERIO.CommPro.Device.Motorola
{
    /// <summary>
    /// An S2 record has a 24-bit address, written in 6 hex characters, so its data starts at
    /// character 8.
    /// </summary>
    internal class S2Record : SRecord
    {
        /// <summary>
        /// The data takes the text between the 6 address characters and the 2 checksum characters,
        /// so it is the length minus 10.
        /// </summary>
        public S2Record(string record)
            : base(record)
        {
            //Set the address string.
            this._addressStr = record.Substring(2, 6);
            //Retrive the address.
            this._address = Int32.Parse(record.Substring(2, 6), System.Globalization.NumberStyles.HexNumber);

            //Retrive the data.
            this._data = record.Substring(8, this._length - 10);
        }

        /// <summary>
        /// Gets a value that reprsents the type of the Motorola record.
        /// </summary>
        public override ushort SType
        {
            get
            {
                //Retrive the type as an integer.
                return 0x5332;//S2 in hex.
            }
        }//public ushort SType...
    }//public class S2Record : SRecord...
}//namespace JALBERIO.CommPro.Device.Motorola...
