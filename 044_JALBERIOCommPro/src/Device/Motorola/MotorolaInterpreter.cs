using System;
using System.Collections.Generic;
using System.IO;

namespace JALBERIO.CommPro.Device.Motorola
{
    /// <summary>
    /// Defines the members of the Motorola S-Record decompiler module.
    /// </summary>
    public interface IMotorolaInterpreter
    {
        /// <summary>
        /// Gets the byte array from the specified S-Record firmware file.
        /// </summary>
        /// <param name="fwFilePath">Full path of the input file.</param>
        /// <param name="wordAlign">Specifies if the stream needs to be word aligned.</param>
        /// <returns>A byte array.</returns>
        byte[] GetByteArray(string fwFilePath, bool wordAlign);

        /// <summary>
        /// Gets the byte stream list from the specified S-Record firmware file.
        /// </summary>
        /// <param name="fwFilePath">Full path of the input file.</param>
        /// <returns>List of SRecord</returns>
        List<SRecord> GetByteStreamList(string fwFilePath);

        /// <summary>
        /// Gets the byte array from the specified S-Record firmware file.
        /// </summary>
        /// <param name="fwFilePath">Full path of the input file.</param>
        /// <param name="order">Order of the bytes to be copied in reverse.</param>
        /// <param name="wordAlign">Specifies if the stream needs to be word aligned.</param>
        /// <returns>A byte array.</returns>
        byte[] GetByteArray(string fwFilePath, eByteOrder order, bool wordAlign);

        /// <summary>
        /// Gets the checksum of the S-Record receord that has been updated.
        /// </summary>
        int Checksum { get; }
    }

    /// <summary>
    /// Set the byte order in which the bytes will be stored.
    /// </summary>
    public enum eByteOrder
    {
        LittleEndian,
        BigEndian
    }

    /// <summary>
    /// Contains the definitions of the methods and properties supported by the Motorola S-Record decompiler module.
    /// </summary>
    public class MotorolaInterpreter : IMotorolaInterpreter
    {
        #region Private Fields
        /// <summary>
        /// Size given to the array that will be filled.
        /// </summary>
        private const int LENGTH = 4128768;

        /// <summary>
        /// A byte array.
        /// </summary>
        protected byte[] _bytes;

        /// <summary>
        /// String reader object.
        /// </summary>
        protected TextReader _reader;
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the MotorolaInterpreter class.
        /// </summary>
        public MotorolaInterpreter()
        {
            //Initialize the byte array.
            _InitArray();
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Gets the byte array from the S-Record file.
        /// </summary>
        /// <param name="fwFilePath">File to be read.</param>
        /// <param name="wordAlign">Specifies if the stream needs to be word aligned.</param>
        /// <returns>A byte array.</returns>
        public byte[] GetByteArray(string fwFilePath, bool wordAlign)
        {
            // The single-order overload always builds the image in little-endian order, so the
            // byte array is returned exactly as the records laid it out with no reversal.
            eByteOrder order = eByteOrder.LittleEndian;
            return GetByteArray(fwFilePath, order, wordAlign);
        }

        /// <summary>
        /// Gets the byte stream from the input S-Record file.
        /// </summary>
        /// <param name="fwFilePath">File to be read.</param>
        public List<SRecord> GetByteStreamList(string fwFilePath)
        {
            //Create the TextReader object.
            this._reader = new StreamReader(File.Open(fwFilePath, FileMode.Open, FileAccess.Read, FileShare.Read));

            //Call the _buildArray() procedure.
            List<SRecord> byteStreamList = _buildArray();

            // The first element is read but never used; an empty list here throws
            // ArgumentOutOfRangeException, so a file with no S1 or S2 records fails before the
            // reader is closed.
            SRecord firstRecord = byteStreamList[0];

            //Close the TextReader object.
            this._reader.Close();

            // Each call reads the whole file again from the start; the returned list keeps the
            // file order of the S1 and S2 records, and S0, S8 and S9 lines are left out.
            return byteStreamList;
        }

        /// <summary>
        /// Gets the byte array from the specified file.
        /// </summary>
        /// <param name="fwFilePath">File to be read.</param>
        /// <param name="order">Order of the bytes.</param>
        /// <param name="wordAlign">Specifies if the stream needs to be word aligned.</param>
        /// <returns>A byte array.</returns>
        public byte[] GetByteArray(string fwFilePath, eByteOrder order, bool wordAlign)
        {
            //Create the TextReader object.
            this._reader = new StreamReader(File.Open(fwFilePath, FileMode.Open, FileAccess.Read, FileShare.Read));

            //Call the _buildArray() procedure.
            this._buildArray(wordAlign);

            //Revert the array order if BigEndian
            if (order == eByteOrder.BigEndian)
            {
                //Reverse the array order.
                this._RevertArray();
            }

            //Close the TextReader object.
            this._reader.Close();

            //Return the byte array.
            return this._bytes;
        }

        /// <summary>
        /// Gets the checksum of the completely built byte array.
        /// </summary>
        public int Checksum
        {
            // The sum is worked out again on every read and depends on the last image built, so it
            // reflects any reversal or truncation already applied to the array.
            get
            {
                return _CalculateChecksum();
            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Initializes the byte array.
        /// </summary>
        private void _InitArray()
        {
            //Set the size of the byte array.
            this._bytes = new byte[LENGTH];

            //Assign 0xFF value to each item of the array.
            for (int count = 0; count < LENGTH; count++)
            {
                // Unwritten addresses keep the value 0xFF, so any gaps between records stay filled
                // with 0xFF in the returned image.
                this._bytes[count] = 0xFF;
            }
        }

        /// <summary>
        /// Generates the byte array.
        /// </summary>
        /// <param name="wordAlign">Specifies if array needs to be word aligned.</param>
        private void _buildArray(bool wordAlign)
        {

            //Set the string to an empty string.
            string read = String.Empty;


            //Start each build from a fresh 0xFF-filled array.
            this._InitArray();

            // This holds the current record, which is null for S0, S8 and S9 lines; record_1 keeps
            // the record with the highest address seen so far.
            SRecord record = null;

            //Create SRecord objects.
            SRecord record_1 = null;

            //Read the SRecord, and check for null object,
            //else store the S-Record object for calculation of 
            //the array size.
            while (this._reader.Peek() >= 0)
            {
                //Read the S-Record.
                record = this._getSRecord(this._reader.ReadLine());

                //Check and set the record.
                if (record != null && record_1 == null)
                {
                    // The first data record seeds the running maximum, so the comparison below
                    // never dereferences a null record_1.
                    record_1 = record;
                }

                //Check and replace record.
                if (record != null && record.Address >= record_1.Address)
                {
                    // Using >= means that when two records share the same highest address, the
                    // later one wins, and its data length sets the end of the image.
                    record_1 = record;
                }


                //Add data to the array, if not null.
                if (record != null)
                {
                    // Records are written at their absolute address into the 0xFF-filled buffer,
                    // so a later record that overlaps an earlier one overwrites it; an address
                    // plus length past LENGTH throws ArgumentException.
                    Array.Copy(record.Data, 0, this._bytes, record.Address, record.Data.Length);
                }

            }

            //Calculate the array length.
            int length = 0;

            // The end of the image is taken from the highest-addressed record, not the
            // farthest-reaching one. For example, a record at 0x100 with 16 bytes gives a length
            // of 0x110. If there are no data records, record_1 is null and this line throws.
            int calculatedLength = record_1.Address + record_1.Data.Length;

            //Check for word align.
            if (wordAlign)
            {
                // This always adds 16 bytes, even when the length is already a multiple of 16. For
                // example, 0x110 becomes 0x120 and 0x10B also becomes 0x120, with the padding
                // bytes left as 0xFF.
                length = ((calculatedLength / 16) * 16) + 16;
            }
            else
            {
                // After this line _bytes is shortened; the next build on the same instance
                // starts again from a full-size array.
                length = calculatedLength;
            }

            //Create a new array, set the size to the length that has been determined
            //earlier.
            byte[] bArr = new byte[length];

            //Copy the used part of the array into the new array.
            Array.Copy(this._bytes, 0, bArr, 0, length);

            //Set the byte array.
            this._bytes = bArr;
        }

        /// <summary>
        /// Generates the buld array.
        /// </summary>
        private List<SRecord> _buildArray()
        {
            //Set the string to an empty string.
            List<SRecord> byteStreamList = new List<SRecord>();
		    string read = String.Empty;


            //Create SRecord objects.
            SRecord record = null;

            //Read the SRecord, and check for null object, else store the S-Record object for calculation of the array size.
            while (this._reader.Peek() >= 0)
            {
                //Read the S-Record.
                record = this._getSRecord(this._reader.ReadLine());

                // Only S1 and S2 records are kept; _getSRecord returns null for header and
                // termination records.
                if (record != null)
                {
                    byteStreamList.Add(record);
                }

            }//while (this._reader.Peek() >= 0)...

            return byteStreamList;
        }

        /// <summary>
        /// Gets the SRecord.
        /// </summary>
        /// <param name="record">S-Record as a string.</param>
        /// <returns>SRecord.</returns>
        private SRecord _getSRecord(string record)
        {
            //Retrive the type of SRecord.
            string srec = record.Substring(0, 2);

            //Retrive the remaining SRecord.
            string remSrec = record.Substring(2, record.Length - 2);

            //Set object to null.
            SRecord srecord = null;

            //Create a record.
            switch (srec)
            {
                // The line's first two characters choose the record type, and the rest of the
                // line, with the "S1" or "S2" removed, is passed to the record constructor.
                case "S1":
                    //Create Srecord.
                    srecord = new S1Record(remSrec);
                    break;
                case "S2":
                    //Create Srecord.
                    srecord = new S2Record(remSrec);
                    break;
                // Header and termination records carry no image data, so they give null and are
                // skipped by both builders.
                case "S0":
                case "S9":
                case "S8":
                    {
                        break;
                    }
                // Any other type, including S3 and blank lines too short to hold two characters,
                // stops the whole parse with an exception.
                default:
                    throw new NotImplementedException("S-Record " + srec + " not supported.");

            }

            return srecord;
        }

        /// <summary>
        /// Reverts the contents of the byte array.
        /// </summary>
        private void _RevertArray()
        {
            //Create a new array.
            byte[] bArr = new byte[this._bytes.Length];

            // This reverses the whole image end to end, so the byte at the last address ends up at
            // index 0, rather than swapping bytes within each word.
            for (int count = 0; count < this._bytes.Length; count++)
            {
                bArr[this._bytes.Length - count - 1] = this._bytes[count];
            }

            //Assign the values to the global byte array.
            this._bytes = bArr;
        }

        /// <summary>
        /// Calculates the checksum of the byte array.
        /// </summary>
        private int _CalculateChecksum()
        {
            // This is a plain int sum of all bytes with no truncation. Even a full 4128768-byte
            // image of 0xFF sums to about 1.05e9, which still fits in an int.
            int checksum = 0;
            for (int i = 0; i < this._bytes.Length; i++)
            {
                checksum = (checksum + this._bytes[i]);
            }
            return checksum;
        }
        #endregion
    }
}
