using System;

namespace JALBERIO.CommPro.Device.Motorola
{
    /// <summary>
	/// Base class of a Motorola S-Record.
	/// </summary>
    public abstract class SRecord
    {
        /// <summary>
        /// Type of the SRecord.
        /// </summary>
        protected ushort _s;
        /// <summary>
        /// Number of bytes in the SRecord that needs to be retrived.
        /// </summary>
        protected byte _count;
        /// <summary>
        /// Memory address to be stored in the SRecord.
        /// </summary>
        protected int _address;
        /// <summary>
        /// Data to be stored in the SRecord.
        /// </summary>
        protected string _data;
        /// <summary>
        /// CRC of the SRecord.
        /// </summary>
        protected byte _chksum;

        /// <summary>
        /// Length of the SRecord.
        /// </summary>
        protected int _length;

        /// <summary>
        /// Address Byte of the SRecord.
        /// </summary>
        protected  string _addressStr;
         /// <summary>
         /// Construct an instance of the SRecord class.
         /// </summary>
         /// <param name="record">A Motorola record.</param>
        public SRecord(string record)
        {
            //Assign 0 to type
            this._s = 0;

            //Retrive the length.
            this._length = record.Length;

            //Retrive the byte-count.
            this._count = Byte.Parse(record.Substring(0, 2), System.Globalization.NumberStyles.HexNumber);

            
            //Retrive the CRC.
            this._chksum = Byte.Parse(record.Substring(this._length - 2, 2), System.Globalization.NumberStyles.HexNumber);
        }//public SRecord(string record)...

        /// <summary>
        /// Gets the value that reprsents the type of the Motorola record.
        /// </summary>
        public virtual ushort SType
        {
            get
            {
                return this._s;
            }
        }//public ushort SType...

        /// <summary>
        /// Gets a value that represents the byte count within the record.
        /// </summary>
        public byte Count
        {
            get
            {
                return this._count;
            }
        }//public byte Count...

        /// <summary>
        /// Gets a value that represnts the address containing the Motorola record.
        /// </summary>
        public int Address
        {
            get
            {
                return this._address;
            }
        }//public int Address...


        /// <summary>
        /// This returns the address as raw bytes parsed from the address text, 2 bytes for S1 and 3
        /// for S2.
        /// </summary>
        public byte[] AddressByte()
        {
            return this._extractDataAddress();
        }

        /// <summary>
        /// Gets a byte array that represents the data within the Motorola record.
        /// </summary>
        public byte[] Data
        {
            get
            {
                return _ExtractData();
            }
        }//public byte[] Data...


        /// <summary>
        /// The result is computed again from the record text on each read, so every access returns
        /// a new array.
        /// </summary>
        public byte[] CompleteData
        {
            get
            {
                return _extractCompleteData();
            }
        }//public byte[] CompleteData...

        /// <summary>
        /// Gets a byte that represents the CRC in the record.
        /// </summary>
        public byte Checksum
        {
            get
            {
                return this._chksum;
            }
        }//public byte Checksum...

        /// <summary>
        /// Method to retrieve the data
        /// </summary>
        /// <returns>Byte array.</returns>
        protected virtual byte[] _ExtractData()
        {
            // The data is two hex characters per byte; an odd character count leaves its last
            // character unread.
            byte[] B = new byte[this._data.Length / 2];

            for (int i = 0; i < this._data.Length; i += 2)
            {
                //Retrive the next byte.
                B[i / 2] = Byte.Parse(this._data.Substring(i, 2), System.Globalization.NumberStyles.HexNumber);
            }//for (int i = 0; i < this._data.Length; i += 2)...

            return B;
        }

        /// <summary>
        /// This returns the address bytes followed by the data bytes, in record order and without
        /// the count or checksum fields, for example 2 address bytes plus N data bytes for an S1
        /// record.
        /// </summary>
        protected virtual byte[] _extractCompleteData()
        {
            byte[] add = this._extractDataAddress();
            byte[] data = this._ExtractData();
            byte[] completeData = new byte[add.Length + data.Length];
            Array.Copy(add, 0, completeData, 0, add.Length);
            Array.Copy(data, 0, completeData, add.Length, data.Length);

            return completeData;
        }

        /// <summary>
        /// The address bytes stay big-endian as written in the record text, for example "1234"
        /// gives { 0x12, 0x34 }.
        /// </summary>
        protected virtual byte[] _extractDataAddress()
        {
            byte[] B = new byte[this._addressStr.Length / 2];

            for (int i = 0; i < this._addressStr.Length; i += 2)
            {
                //Retrive the next byte.
                B[i / 2] = Byte.Parse(this._addressStr.Substring(i, 2), System.Globalization.NumberStyles.HexNumber);
            }//for (int i = 0; i < this._addressStr.Length; i += 2)...

            return B;
        }
    }//public abstract class SRecord...
}//namespace JALBERIO.CommPro.Device.Motorola...
