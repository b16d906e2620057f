/*
 * Represents a device program ID as six fields and converts it to and from a 16-hex-digit string.
 * The string constructor checks the length, then cuts fixed-width slices and hands each one to a
 * private parser that sets the matching property: 1 digit for format, 5 for manufacturer, 4 for
 * device class, and 2 each for usage, channel type and model number. ToString writes the same
 * fields back in the same order. The default constructor sets fixed development values instead of
 * parsing.
 */
using System;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Network.LON;


namespace JALBERIO.FX.Profiles.LON
{
    /// <summary>
    /// ProgramID format is as shown below
    /// 12 Hex Digits in this order 
    /// 1.SPID Format(1) 2. Manufacturer ID - 5(MSB) 3. Device Class - 2 Bytes
    /// 4. Usage (8 LSBs of SPID) 5.Channel Type 6.Model Number
    /// 
    /// </summary>

    [Serializable]
    public class LONProgramID : ILONProgramID, ICloneable
    {
        #region Private Fields

        private eSPIDFormat _format;
        private Int64 _manufacturer;
        private Byte[] _deviceClass = new Byte[2];
        private Byte _usage;
        private Byte _channelType;
        private Byte _modelNumber;

        #endregion

        #region Constructors

        /// <summary>
        /// With these defaults ToString yields "9" + "00011" + "0600" + "04" + "04" + "00", which
        /// is "9000110600040400".
        /// </summary>
        public LONProgramID()
        {
            //intialize the member variables to default values
            _format = eSPIDFormat.Development;
            _manufacturer = 0x11;//default manufacturer ID
            _deviceClass = new Byte[2] { 0x06, 0x00 };//default device class
            _usage = 0x04;
            _channelType = 0x04;
            _modelNumber = 0x00;
        }

        public LONProgramID(String programID)
        {
            // Only a string of exactly 16 characters is parsed; any other string, or null, throws
            // ProgramIDNotValid. The parsers run in order, so an invalid slice throws partway
            // through construction.
            if (programID != null && programID != string.Empty && programID.Length == 16)
            {
                //get SPID Format
                pBuildSPIDFormat(programID.Substring(0, 1));

                //get manufacturer
                pBuildSPIDManufacturer(programID.Substring(1, 5));

                //get deviceclass
                pBuildSPIDDeviceClass(programID.Substring(6, 4));

                //get usage
                pBuildSPIDUsage(programID.Substring(10, 2));

                //get channeltype
                pBuildSPIDChannelType(programID.Substring(12, 2));

                //get modelnumber
                pBuildSPIDModelNumber(programID.Substring(14, 2));

            }
            else
            {
                //throw new exception for invalid programID
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ProgramIDNotValid);
            }
        }
        #endregion

        #region Public Properties

        public eSPIDFormat Format
        {
            get
            {
                return _format;
            }
            set
            {
                _format = value;
            }
        }

        public Int64 Manufacturer
        {
            get
            {
                return _manufacturer;
            }
            set
            {
                _manufacturer = value;
            }
        }
        /// <summary>
        /// The getter hands out the internal array itself, so a caller that changes its elements
        /// changes this ID. The setter stores whatever array it is given, but ToString reads
        /// indexes 0 and 1, so the array needs at least two bytes.
        /// </summary>
        public Byte[] DeviceClass
        {
            get
            {
                return _deviceClass;
            }
            set
            {
                _deviceClass = value;
            }
        }

        public Byte Usage
        {
            get
            {
                return _usage;
            }
            set
            {
                _usage = value;
            }
        }

        public Byte ChannelType
        {
            get
            {
                return _channelType;
            }
            set
            {
                _channelType = value;
            }
        }

        public Byte ModelNumber
        {
            get
            {
                return _modelNumber;
            }
            set
            {
                _modelNumber = value;
            }
        }
        #endregion

        #region public Methods

        /// <summary>
        /// Any format other than Standard is written as "9". Each X5 or X2 format pads its value
        /// with leading zeros, so single bytes always take two digits.
        /// </summary>
        public override string ToString()
        {
            string programID;
            programID = (this.Format == eSPIDFormat.Standard) ? "8" : "9";
            programID += this.Manufacturer.ToString("X5");
            programID += this.DeviceClass[0].ToString("X2");
            programID += this.DeviceClass[1].ToString("X2");
            programID += this.Usage.ToString("X2");
            programID += this.ChannelType.ToString("X2");
            programID += this.ModelNumber.ToString("X2");
            return programID;
        }

        #endregion

        #region Private Methods

        private void pBuildSPIDFormat(string spid)
        {
            // Only "8" (Standard) and "9" (Development) are accepted; any other first digit throws
            // SPIDFormatNotSupported.
            if (spid == "8")
            {
                this.Format = eSPIDFormat.Standard;
            }
            else if (spid == "9")
            {
                this.Format = eSPIDFormat.Development;
            }
            else
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.SPIDFormatNotSupported);
            }
        }

        private void pBuildSPIDManufacturer(string spid)
        {
            // Parses the five-digit slice as base 16, giving a value from 0 to 0xFFFFF. A non-hex
            // character makes Convert throw a FormatException.
            this.Manufacturer = Convert.ToInt64("0" + spid, 16);
        }

        private void pBuildSPIDDeviceClass(string spid)
        {
            this.DeviceClass = BaseConverter.HexToByte(spid);
        }

        private void pBuildSPIDUsage(string spid)
        {
            byte[] LSB = BaseConverter.HexToByte(spid);
            // Only the first byte of the converted two-digit slice is kept; the next two parsers
            // do the same.
            this.Usage = LSB[0];
        }

        private void pBuildSPIDChannelType(string spid)
        {
            byte[] LSB = BaseConverter.HexToByte(spid);
            this.ChannelType = LSB[0];
        }

        private void pBuildSPIDModelNumber(string spid)
        {
            byte[] LSB = BaseConverter.HexToByte(spid);
            this.ModelNumber = LSB[0];
        }
        #endregion

        #region ICloneable Members

        /// <summary>
        /// The copy is made entirely by CloningUtility.Clone for this type.
        /// </summary>
        public object Clone()
        {
            // create a clone of the same item
            return CloningUtility.Clone<LONProgramID>(this);
        }

        #endregion
    }
}
