/*
 * Adapts an N2 network driver to typed point values for one open interface handle. Reads decode
 * the driver's byte buffer with a type chosen by region number; writes and overrides encode a
 * value back into bytes before calling the driver, and releases send no payload. BuildTypeEx is
 * the shared step that turns a region index (1 to 7, or 255 for arrays) into a type from the type
 * builder, so any region-based call that reaches it fails with ApplicationException for other
 * indexes. Driver results are tested against ErrorMask, and a match becomes an N2Exception.
 * Custom-record reads and writes address records by a hexadecimal record ID string instead of a
 * region and object number.
 */
using System;


namespace JALBERIO.FXCommProN2.Server
{
    #region Class N2DeviceValueProvider
    /// <summary>
    /// Principal class for N2 Device Value Provider
    /// </summary>
    internal class N2DeviceValueProvider : Interfaces.ICommProN2ValueProvider
    {
        #region constructor
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="driver"></param>
        /// <param name="typeBuilder"></param>
        /// <param name="interfaceHandle"></param>
        public N2DeviceValueProvider(Interfaces.IN2NetworkDriver driver, Common.Types.ITypeBuilder typeBuilder, int interfaceHandle)
        {
            // The driver, handle and type builder are stored as given, with no null checks; every
            // driver call below passes this same handle.
            this.driver = driver;
            _interfaceHandle = interfaceHandle;
            _typeBuilder = typeBuilder;
        }
        #endregion

        #region Implemetation of ICommProValueProvider
        /// <summary>
        /// Methodo responsable for return the IType Object with respect to RegionIndex specify as argument
        /// </summary>
        /// <param name="RegionIndex"></param>
        /// <returns></returns>
        public Common.Types.ITypeEx GetTypeEx(Byte RegionIndex)
        {
            // Type lookup is delegated to BuildTypeEx, so an unsupported region throws
            // ApplicationException here too.
            return BuildTypeEx(RegionIndex);
        }

        /// <summary>
        /// Method responsable for retreive the value for the specific point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="ObjectNumber"></param>
        /// <param name="Status"></param>
        /// <returns></returns>
        public Common.Types.IValue ReadPointValue(Byte DeviceAddress, Byte RegionIndex, Byte ObjectNumber, out Byte Status)
        {
            Byte[] rawStream;
            Common.Types.IValue valuePoint = null;
            // Status is cleared before the driver call, so it stays 0 if the call throws before
            // filling it.
            Status = 0;
            int nRet;

            try
            {
                nRet = driver.ReadPointValueAndStatus(_interfaceHandle, DeviceAddress, RegionIndex, ObjectNumber, out Status, out rawStream);

                // A result counts as an N2 error when every bit of ErrorMask is set in it; other
                // bits may vary.
                if ((nRet & ErrorMask) == ErrorMask)
                {
                    throw new N2Exception(true);
                }
                else if (nRet != -1)
                {
                    Common.Types.ITypeEx iType = BuildTypeEx(RegionIndex);
                    // Bit 0 of Status selects the decoding: when clear, the raw bytes are decoded
                    // as BER with the region's type; when set, the bytes are ignored and a value
                    // is created from null.
                    if ((Status & 0x01) == 0)
                    {
                        System.IO.MemoryStream ms = new System.IO.MemoryStream(rawStream);
                        valuePoint = iType.Deserialize(ms, Common.Types.eSerializedFormat.BER);
                        ms.Close();
                    }
                    else
                    {
                        valuePoint = iType.CreateValue(null);
                    }
                }
                else
                {
                    // This exception is caught by the handler below, so the caller sees a null
                    // return rather than this exception.
                    throw new System.InvalidCastException("Read Failed");
                }
                return valuePoint;

            }
            catch (Exception e)
            {
                // Only N2 errors propagate, rethrown as a new N2Exception(true). Every other
                // exception, including decoding failures, ends the read with whatever valuePoint
                // held, which is null unless an assignment had already completed.
                if (e is N2Exception)
                {
                    throw new N2Exception(true);
                }
                return valuePoint;
            }
        }

        /// <summary>
        /// Method responsable for update the point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="ObjectNumber"></param>
        /// <param name="newValue"></param>
        public void WritePointValue(Byte DeviceAddress, Byte RegionIndex, Byte ObjectNumber, Common.Types.IValue newValue)
        {
            // Numeric and enum values are rebuilt through the region's type, which ReadPointValue
            // decodes with, so that the encoded number is the presentation value (for an enum value,
            // its state's number).
            Common.Types.ITypeEx iType = (Common.Types.ITypeEx)newValue.Type;
            Common.Types.INumericType numericType = null;
            Double CalculatedInvalid;
            if (newValue is Common.Types.INumericValue)
            {
                iType = BuildTypeEx(RegionIndex);
                if (newValue.IsInvalid)
                {
                    // The invalid marker comes from the incoming value's own numeric type and unit
                    // system, read before newValue is replaced, and is then re-created as a value
                    // of the region type.
                    numericType = newValue.Type as Common.Types.INumericType;
                    CalculatedInvalid = numericType.UnitsOfMeasures[(newValue as Common.Types.INumericValue).System].CalculatedInvalid;
                    newValue = iType.CreateValue(CalculatedInvalid);
                }
                else
                {
                    newValue = iType.CreateValue((newValue as Common.Types.INumericValue).PresentationValue);
                }
            }
            else if (newValue is Common.Types.IEnumValue)
            {
                iType = BuildTypeEx(RegionIndex);
                newValue = iType.CreateValue((newValue as Common.Types.IEnumValue).ToNumeric());
            }
            // The BER stream is always produced, even for regions 2 and 4 whose payload is built
            // separately below; MemoryStream.ToArray still works after Close.
            System.IO.MemoryStream ms = new System.IO.MemoryStream();
            iType.Serialize(ms, newValue, Common.Types.eSerializedFormat.BER);
            ms.Close();
            Byte[] ba;
            // Regions 2 and 4 send a single byte. The value's text must parse as a byte (0 to
            // 255); 0 becomes 0x00 and any other number, e.g. 5, becomes 0x40.
            if (RegionIndex == 2 || RegionIndex == 4)
            {
                Byte b = Convert.ToByte(newValue.ToString());
                if (b == 0)
                {
                    ba = new Byte[1];
                    ba[0] = 0x00;
                }
                else
                {
                    ba = new Byte[1];
                    ba[0] = 0x40;
                }
            }
            else
            {
                ba = ms.ToArray();
            }
            Byte override_attribute = 0;
            // The attribute depends only on the region: regions 1 and 3 get 3, regions 2 and 4 to
            // 7 get 2. Region 255 and any unlisted region reach the default and throw after
            // encoding but before any driver traffic.
            switch (RegionIndex)
            {
                case 1:
                case 3:
                    override_attribute = 3;    // set commit & override flags
                    break;
                case 2:
                case 4:
                case 5:
                case 6:
                case 7:
                    override_attribute = 2;    // set commit flag
                    break;
                default:
                    throw new System.ApplicationException("Write is not supported for selected region");
            }
            // nRet starts at -1 so that a driver call that throws still leaves a result to test.
            int nRet = -1;
            try
            {
                // Driver exceptions are discarded here; nRet then keeps its initial -1.
                nRet = driver.WritePointAttribute(_interfaceHandle, DeviceAddress, RegionIndex, ObjectNumber, override_attribute, ba);
            }
            catch (Exception)
            {
            }
            // -1 has every bit set, so it matches ErrorMask; a thrown driver call therefore
            // surfaces as N2Exception, while results without the mask bits return silently.
            if ((nRet & ErrorMask) == ErrorMask)
            {
                throw new N2Exception(true);
            }
        }

        /// <summary>
        /// Method responsable for override the value for the specific point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="ObjectNumber"></param>
        /// <param name="newValue"></param>
        public void OverridePointValue(Byte DeviceAddress, Byte RegionIndex, Byte ObjectNumber, Common.Types.IValue newValue)
        {
            Common.Types.INumericType numericType = null;
            // Encodes exactly as WritePointValue does, but there is no region switch and no
            // attribute byte: the region goes to driver.Override as given.
            Common.Types.ITypeEx iType = (Common.Types.ITypeEx)newValue.Type;
            Double CalculatedInvalid;
            if (newValue is Common.Types.INumericValue)
            {
                iType = BuildTypeEx(RegionIndex);
                if (newValue.IsInvalid)
                {
                    numericType = newValue.Type as Common.Types.INumericType;
                    CalculatedInvalid = numericType.UnitsOfMeasures[(newValue as Common.Types.INumericValue).System].CalculatedInvalid;
                    newValue = iType.CreateValue(CalculatedInvalid);
                }
                else
                {
                    newValue = iType.CreateValue((newValue as Common.Types.INumericValue).PresentationValue);
                }
            }
            else if (newValue is Common.Types.IEnumValue)
            {
                iType = BuildTypeEx(RegionIndex);
                newValue = iType.CreateValue((newValue as Common.Types.IEnumValue).ToNumeric());
            }
            System.IO.MemoryStream ms = new System.IO.MemoryStream();
            iType.Serialize(ms, newValue, Common.Types.eSerializedFormat.BER);
            ms.Close();
            Byte[] ba;
            if (RegionIndex == 2 || RegionIndex == 4)
            {
                Byte b = Convert.ToByte(newValue.ToString());
                if (b == 0)
                {
                    ba = new Byte[1];
                    ba[0] = 0x00;
                }
                else
                {
                    ba = new Byte[1];
                    ba[0] = 0x40;
                }
            }
            else
            {
                ba = ms.ToArray();
            }

            // Same result handling as WritePointValue: a thrown driver call leaves -1, which
            // matches ErrorMask.
            int nRet = -1;
            try
            {
                nRet = driver.Override(_interfaceHandle, DeviceAddress, RegionIndex, ObjectNumber, ba);
            }
            catch (Exception)
            {
            }
            if ((nRet & ErrorMask) == ErrorMask)
            {
                throw new N2Exception(true);
            }
        }

        /// <summary>
        /// Method responsable for release the value for the specific point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="ObjectNumber"></param>
        public void ReleasePointValue(Byte DeviceAddress, Byte RegionIndex, Byte ObjectNumber)
        {
            // No payload is sent; as in the other write paths, a thrown driver call leaves -1 and
            // becomes N2Exception.
            int nRet = -1;
            try
            {
                nRet = driver.OverrideRelease(_interfaceHandle, DeviceAddress, RegionIndex, ObjectNumber);
            }
            catch (Exception)
            {
            }
            if ((nRet & ErrorMask) == ErrorMask)
            {
                throw new N2Exception(true);
            }
        }
        #endregion

        #region CommProN2ValueProvider methods

        #region ReadCustomPointValue

        /// <summary>
        /// Method responsable for retreive the value for the specific point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RecordID"></param>
        /// <returns></returns>
        public Common.Types.IValue ReadCustomPointValue(Byte DeviceAddress, string RecordID)
        {
            System.IO.MemoryStream ms = new System.IO.MemoryStream();
            Byte[] Record;
            bool bLastRecord = false;

            // RecordID is hexadecimal text, e.g. "1A" gives 26; text that is not hex throws
            // FormatException before any driver call.
            int TempRecordID = System.Convert.ToInt32(RecordID, 16);
            int RecordCounter = 0;
            // Records are gathered into this fixed 256-byte buffer, and all 256 bytes are decoded
            // later however many arrived; bytes not filled stay zero.
            Byte[] BufferTemp = new Byte[256];

            while (!bLastRecord)
            {
                // Uploading continues until the driver flags the last record; each pass asks for
                // the ID 256 above the previous one, e.g. 26, 282, 538.
                int ret = driver.UploadRecord(_interfaceHandle, DeviceAddress, TempRecordID, out Record, out bLastRecord);
                if (ret == 0)
                {
                    try
                    {
                        // A record that would run past the buffer's end makes CopyTo throw; the
                        // exception is discarded and both counters still advance.
                        Record.CopyTo(BufferTemp, RecordCounter);
                    }
                    catch (Exception ex)
                    {
                        var iMsg = ex.Message;
                    }
                    
                    TempRecordID += 256;
                    RecordCounter += Record.Length;
                }
                else
                {
                    // Any nonzero driver result ends the read with ReadCustomPointException
                    // carrying the code, and records already gathered are dropped.
                    ms.Close();
                    throw new ReadCustomPointException("ReadCustomPointValue error code " + ret.ToString());
                }
            }
            ms.Write(BufferTemp, 0, BufferTemp.Length);
            ms.Seek(0, System.IO.SeekOrigin.Begin);

            // Just get the type for region 255
            Common.Types.ITypeEx iType = BuildTypeEx(255);
            // Region 255 maps to N2_ARRAY, decoded with the Raw format rather than BER; the cast
            // expects that type to yield an array value.
            Common.Types.IArrayValue _value = (Common.Types.IArrayValue) iType.Deserialize(ms, Common.Types.eSerializedFormat.Raw);
            ms.Close();
            return _value;
        }

        /// <summary>
        /// Method responsable for retreive the value for the specific point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RecordID"></param>
        /// <param name="snvtId">
        /// </param>
        /// <returns></returns>
        public Common.Types.IValue ReadRawMemory(Byte DeviceAddress, string RecordID, string snvtId)
        {
            byte[] rawStream = null;
            bool bLastRecord = false;
            // Parsed as an unsigned 16-bit hex ID, so text above FFFF throws OverflowException.
            // Unlike ReadCustomPointValue, a single record is uploaded and its type comes from
            // snvtId through the type builder rather than from a region.
            UInt16 TempRecordID = System.Convert.ToUInt16(RecordID, 16);

            driver.UploadRecord(_interfaceHandle, DeviceAddress, TempRecordID, out rawStream, out bLastRecord);

            Common.Types.ITypeEx typeEx = (Common.Types.ITypeEx) _typeBuilder.Build(snvtId);                        
            // Converter.RawToValue decodes the uploaded bytes against the type built from snvtId.
            Common.Types.IValue  value  = Common.Items.Converter.RawToValue(typeEx, rawStream, true);
            
            return value;
        }
        #endregion

        #region WriteCustomPointValue

        /// <summary>
        /// Method responsable for update the point
        /// </summary>
        /// <param name="DeviceAddress"></param>
        /// <param name="RecordID"></param>
        /// <param name="newValue"></param>
        public void WriteCustomPointValue(Byte DeviceAddress, string RecordID,
            Common.Types.IValue newValue)
        {
            // The whole raw encoding of the value, using its own type, goes out in one
            // DownloadRecord call from offset 0 with the last-record flag set.
            int TempRecordID = System.Convert.ToInt32(RecordID, 16);            
            Byte[] Record = Common.Items.Converter.ValueToRaw(newValue.Type, newValue, true);

            int nRet = driver.DownloadRecord(_interfaceHandle, DeviceAddress, TempRecordID, Record, 0, Record.Length, true);

            // Any nonzero result becomes WriteCustomPointException with the numeric code as its
            // message.
            if (nRet != 0)
            {
                throw new WriteCustomPointException(nRet.ToString());
            }
        }

        #endregion
        #endregion 

        #region Private methods

        #region ByteArrayToString

        /// <summary>
        /// Method responsable to convert byte to string 
        /// </summary>
        /// <param name="InputArray"></param>
        /// <returns></returns>
        private string ByteArrayToString(Byte[] InputArray)
        {
            // Each byte becomes two uppercase hex digits, e.g. {0x1A, 0x05} gives "1A05"; an empty
            // array gives an empty string.
            int ArraySize = InputArray.Length;
            string ResultString = "";

            for (int i = 0; i < ArraySize; i++)
            {
                ResultString = ResultString + InputArray[i].ToString("X2");
            }
            return ResultString;
        }

        #endregion

        #region StringToByteArray

        /// <summary>
        /// Method responsable to convert string to byte
        /// </summary>
        /// <param name="sInputString"></param>
        /// <returns></returns>
        private Byte[] StringToByteArray(string sInputString)
        {
            // Upper-casing lets 'a' to 'f' convert like 'A' to 'F'. Digits subtract 48 ('0') and
            // letters subtract 55, so 'A' gives 10; "7b" becomes "7B", then 7*16 + 11 = 123.
            string sString = sInputString.ToUpper();
            int Strlen = sString.Length;
            // The output holds one byte per pair of characters, so the text is expected to have an
            // even length.
            Byte[] ByteResult = new Byte[Strlen / 2];
            Byte BConvert;
            int i = 0;
            int j = 0;

            while (i < Strlen)
            {
                if (sString[i] >= '0' && sString[i] <= '9')
                {
                    BConvert = Convert.ToByte(sString[i] - 48);
                }
                else
                {
                    BConvert = Convert.ToByte(sString[i] - 55);
                }
                // The first character of each pair is the high nibble, shifted by multiplying by
                // 16; the second is added as the low nibble.
                ByteResult[j] = Convert.ToByte(BConvert * 16);
                if (sString[i + 1] >= '0' && sString[i + 1] <= '9')
                {
                    BConvert = Convert.ToByte(sString[i + 1] - 48);
                }
                else
                {
                    BConvert = Convert.ToByte(sString[i + 1] - 55);
                }
                ByteResult[j] = (Byte)(ByteResult[j] + BConvert);
                i = i + 2;
                j = j + 1;
            }
            return ByteResult;
        }

        #endregion

        #region BuildTypeEx
        /// <summary>
        /// Build the type with respect to region index specify as argument
        /// </summary>
        /// <param name="regionIndex"></param>
        /// <returns></returns>
        private Common.Types.ITypeEx BuildTypeEx(byte regionIndex)
        {
            // Indexes 1 to 7 map to Region_1 through Region_7 and 255 maps to N2_ARRAY; any other
            // byte, including 0, throws ApplicationException.
            Common.Types.eN2Type nType;
            switch (regionIndex)
            {
                case 1: // Region No Command 0x73
                    nType = Common.Types.eN2Type.Region_1;
                    break;

                case 2: // Region No Command 0x33
                    nType = Common.Types.eN2Type.Region_2;
                    break;

                case 3: // Region No Command 0xF7
                    nType = Common.Types.eN2Type.Region_3;
                    break;

                case 4: // Region No Command 0x83
                    nType = Common.Types.eN2Type.Region_4;
                    break;

                case 5: // Region No Command 0xD4
                    nType = Common.Types.eN2Type.Region_5;
                    break;

                case 6: // Region No Command 0xC7
                    nType = Common.Types.eN2Type.Region_6;
                    break;

                case 7:	// Sequence control
                    nType = Common.Types.eN2Type.Region_7;
                    break;

                case 255: // Extended Command 0xB007
                    nType = Common.Types.eN2Type.N2_ARRAY;
                    break;
                default:
                    throw new System.ApplicationException("unexpected region number");
            }
            // The builder's result is cast with as, so a result that is not an ITypeEx comes back
            // as null.
            return _typeBuilder.BuildN2Type(nType) as Common.Types.ITypeEx;
        }
        #endregion

        #endregion 

        #region Local Members

        /// <summary>
        /// Bits set in a driver result that signal an N2 error.
        /// </summary>
        private const int ErrorMask = -1610612736;

        /// <summary>
        /// Set once by the constructor and used by every read, write, override and release.
        /// </summary>
        private Interfaces.IN2NetworkDriver driver;
        /// <summary>
        /// Passed unchanged as the first argument of every driver call.
        /// </summary>
        private int _interfaceHandle;
        /// <summary>
        /// Shared by BuildTypeEx for region types and by ReadRawMemory for types named by snvtId.
        /// </summary>
        private Common.Types.ITypeBuilder _typeBuilder;
        #endregion
    }
    #endregion
}
