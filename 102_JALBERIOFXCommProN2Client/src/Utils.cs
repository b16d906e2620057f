/*
 * Reads per-family device settings from an XML resource embedded in the executing assembly, loads
 * application files through a CommPro application manager, and converts values between hex text,
 * byte arrays, big-endian integers and file streams. Family lookups all go through _SelectXMLNode,
 * which reloads DeviceInfoResources.xml on every call and returns the first root child whose first
 * attribute, split on commas, contains the requested id; the GetResx accessors then walk fixed
 * element names below that node. The application helpers start from GetCommProN2Application, which
 * turns any build failure into an ApplicationDownloadException. Every member is static and the
 * class keeps no fields beyond constants, so calls share no state and need no order.
 */
using System;
using System.IO;
using System.Xml;
using System.Reflection;
using System.Collections.Generic;
using JALBERIO.Common.Types;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Application.Data;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FX.Applications.Data;

namespace JALBERIO.FXCommProN2.Client
{
    //*********************************************************
    //PUBLIC CLASS
    //*********************************************************

    /// <summary>Provides generic Utilities.</summary>
    public class Utils
    {
        //*********************************************************
        //RESX FIELDS
        //*********************************************************
        private const string RES_NAME                           = "Name";
        /// <summary>
        /// Element names read below a family node: Name, FWVersion, RecordLength and
        /// ErrorListVersion sit directly under it. OperationCompleteTimeout, StartAddress and
        /// StopAddress are looked up under both the Application and the Display elements.
        /// MaxFileSystemDimension is looked up under Application only.
        /// </summary>
        private const string RES_FW_VERSION                     = "FWVersion";
        private const string RES_REC_LEN                        = "RecordLength";
        private const string RES_TIMEOUT                        = "OperationCompleteTimeout";
		private const string RES_APPLICATION                    = "Application";
        private const string RES_DISPLAY                        = "Display";
        private const string RES_START_ADDR                     = "StartAddress";
        private const string RES_STOP_ADDR                      = "StopAddress";
        private const string RES_MAX_FS_DIM                     = "MaxFileSystemDimension";
        private const string RES_ERROR_LST_VER                  = "ErrorListVersion";        
        /// <summary>
        /// Configuration holds CDBApplicationFormat and Regions. Each Regions child carries an ID
        /// attribute and may hold SupportedAttributes or WriteableAttributes elements with
        /// comma-separated numbers.
        /// </summary>
        private const string RES_CONFIGURATION                  = "Configuration";
        private const string RES_CDB_FORMAT                     = "CDBApplicationFormat";
        private const string RES_REGIONS                        = "Regions";
        private const string RES_ID                             = "ID";
        private const string RES_SUPPORTED_ATTRIBUTES           = "SupportedAttributes";
        private const string RES_WRITABLE_ATTRIBUTES            = "WriteableAttributes";
        //*********************************************************
        //
        //*********************************************************
		public const int BYTESTREAM_FAMILY_ID_START_POS        = 4;
        /// <summary>
        /// Byte offsets inside an application byte stream. GetApplicationFamilyID,
        /// GetApplicationCustomerID and GetApplicationID use the same offsets as literal numbers,
        /// so changing one of these constants does not move those reads.
        /// </summary>
        public const int BYTESTREAM_CUSTOMER_ID_START_POS      = 6;
        public const int BYTESTREAM_APPLICATION_ID_START_POS   = 8;

        /// <summary>
        /// Each mask is one bit of the raw service word tested by IsServiceSupported. Bits 0x0002
        /// to 0x0008 have no mask here.
        /// </summary>
        private const ushort HEX_MODE_MASK                     = 0x0001;
        private const ushort FTP_MODE_MASK                     = 0x0010;
        private const ushort JCIFS_MODE_MASK                   = 0x0020;
        private const ushort TREND_MODE_MASK                   = 0x0040;
        private const ushort EVENT_MODE_MASK                   = 0x0080;
        private const ushort PSTHR_MODE_MASK                   = 0x0100;
        private const ushort SEQ_FW_DWNLD_MASK                 = 0x0200;
        //*********************************************************
        //
        //*********************************************************
        public static Boolean FamilyIDExists(String familyID)
        {
            // True when any node of the device resource lists this exact id. The comparison is
            // plain string equality, so case and any "0x" prefix must match the resource text.
            if (_SelectXMLNode(familyID) != null)
            {
                return true;
            }
            return false;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String[] GetCompatibleFamilyIds(String familyID)
        {
            // Stays null when the family is unknown, when it has no FamilyIdCrossTable, or when no
            // entry's SourceID equals the id.
            String[] CompatibleFamilyIds = null;
            XmlNode node = Utils._SelectXMLNode(familyID);
            if (node != null)
            {
                XmlNode subnode = node.SelectSingleNode(RES_CONFIGURATION + "/FamilyIdCrossTable");
                if (subnode != null)
                {
                    foreach(XmlNode cross_family in subnode.ChildNodes)
                    {
                        // Every cross-table child must carry a SourceID attribute. The first match
                        // wins, and CompatibleIDs is split on commas without trimming: "a,b" gives
                        // "a" and "b", while "a, b" gives "a" and " b".
                        if (cross_family.Attributes["SourceID"].Value == familyID)
                        {
                            CompatibleFamilyIds = cross_family.Attributes["CompatibleIDs"].Value.Split(new Char[] { ',' });
                            break;
                        }
                    }
                }
            }
            return CompatibleFamilyIds;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String GetResxDeviceName(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            // An unknown family yields "Generic Device" instead of throwing.
            // CanManageSupportedOperations and IsIOMDevice rely on this fallback for ids that are
            // not in the resource.
            String devName = "";
            if (node != null)
            {
                // FirstChild is the text node inside the Name element, so its Value is the
                // element's text.
                devName = node.SelectSingleNode(RES_NAME).FirstChild.Value;
            }
            else
            {
                devName = "Generic Device";
            }
            return devName;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String GetResxErrorListVersion(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            String elVersion = "";
            if (node != null)
            {
                elVersion = node.SelectSingleNode(RES_ERROR_LST_VER).FirstChild.Value;
            }
            else
            {
                // Unknown families get the fixed text "Unknown" rather than an exception, like the
                // other string getters.
                elVersion = "Unknown";
            }
            return elVersion;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String GetResxFWVersion(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            String fwVersion = "";
            if (node != null)
            {
                fwVersion = node.SelectSingleNode(RES_FW_VERSION).FirstChild.Value;
            }
            else
            {
                fwVersion = "Unknown FW Version";
            }
            return fwVersion;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String GetResxCDBApplicationFormat(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            String fw_version = "";
            if (node != null)
            {
                // The CDB format is nested one level deeper than the other string settings, under
                // Configuration.
                fw_version = node.SelectSingleNode(RES_CONFIGURATION).SelectSingleNode(RES_CDB_FORMAT).FirstChild.Value;
            }
            else
            {
                fw_version = "Unknown Format";
            }
            return fw_version;
        }
        //*********************************************************
        //
        //*********************************************************
        public static List<Int32> GetResxSupportedRegions(String familyID)
        {
            // This getter has no fallback, and neither do the numeric getters below. The family
            // must exist in the resource, because an unknown id leaves node null before any child
            // is read.
            XmlNode node = _SelectXMLNode(familyID);
            List<Int32> IDs = new List<Int32>();
            foreach (XmlNode SubNode in node.SelectSingleNode(RES_CONFIGURATION).SelectSingleNode(RES_REGIONS).ChildNodes)
            {
                // Each Regions child's ID attribute is parsed as a decimal integer, in document
                // order.
                IDs.Add(Convert.ToInt32(SubNode.Attributes[RES_ID].Value));
            }
            return IDs;
        }
        //*********************************************************
        //
        //*********************************************************
        public static List<Int32> GetResxSupportedAttributes(String familyID, Int32 region)
        {
            // Both attribute getters differ only in the element name passed on:
            // SupportedAttributes or WriteableAttributes.
            return GetResxAttributesType(familyID, region, RES_SUPPORTED_ATTRIBUTES);
        }
        //*********************************************************
        //
        //*********************************************************
        public static List<Int32> GetResxWritableAttributes(String familyID, Int32 region)
        {
            return GetResxAttributesType(familyID, region, RES_WRITABLE_ATTRIBUTES);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxRecordLength(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            // The record length is parsed as decimal text, unlike the addresses below.
            return Convert.ToInt32(node.SelectSingleNode(RES_REC_LEN).FirstChild.Value);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxApplicationOperationCompleteTimeout(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            return Convert.ToInt32(node.SelectSingleNode(RES_APPLICATION).SelectSingleNode(RES_TIMEOUT).FirstChild.Value);
        }
		//*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxApplicationStartAddress(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            // Addresses are parsed in base 16. For example, text "1F00" gives 7936, while the
            // timeouts and sizes are parsed as decimal.
            return Convert.ToInt32(node.SelectSingleNode(RES_APPLICATION).SelectSingleNode(RES_START_ADDR).FirstChild.Value, 16);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxApplicationStopAddress(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            return Convert.ToInt32(node.SelectSingleNode(RES_APPLICATION).SelectSingleNode(RES_STOP_ADDR).FirstChild.Value, 16);
        }
	//*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxMaxFileSystemDimension(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            // Parsed as decimal. Only the Application element is searched for this setting.
            return Convert.ToInt32(node.SelectSingleNode(RES_APPLICATION).SelectSingleNode(RES_MAX_FS_DIM).FirstChild.Value);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxDisplayOperationCompleteTimeout(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            // The Display timeout reuses the same OperationCompleteTimeout element name, but reads
            // it under Display instead of Application.
            return Convert.ToInt32(node.SelectSingleNode(RES_DISPLAY).SelectSingleNode(RES_TIMEOUT).FirstChild.Value);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxDisplayStartAddress(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            return Convert.ToInt32(node.SelectSingleNode(RES_DISPLAY).SelectSingleNode(RES_START_ADDR).FirstChild.Value, 16);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetResxDisplayStopAddress(String familyID)
        {
            XmlNode node = _SelectXMLNode(familyID);
            return Convert.ToInt32(node.SelectSingleNode(RES_DISPLAY).SelectSingleNode(RES_STOP_ADDR).FirstChild.Value, 16);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Byte[] StringToByteArray(String sInputString)
        {
            // Upper-casing folds a to f into A to F, so one letter rule covers both cases. The
            // input must have even length and hold only hex digits, because characters are
            // consumed in pairs.
            String sValue = sInputString.ToUpper();
            Int32 iLen = sValue.Length;
            // Two characters make one byte, for example "1FA0" gives 2 bytes.
            Byte[] ConvertedArray = new Byte[iLen / 2];
            Byte ByteValue;
            int i = 0;
            int j = 0;

            while (i < iLen)
            {
                if (sValue[i] >= '0' && sValue[i] <= '9')
                {
                    ByteValue = Convert.ToByte(sValue[i] - '0');
                }
                else
                {
                    // Subtracting '7' (code 55) maps 'A' (65) to 10 through 'F' (70) to 15,
                    // because letters do not follow the digits directly in ASCII.
                    ByteValue = Convert.ToByte(sValue[i] - '7');
                }
                // The first character of a pair is the high nibble. In "1F", '1' stores 16 here
                // and 'F' then adds 15, giving 31.
                ConvertedArray[j] = Convert.ToByte(ByteValue * 16);

                if (sValue[i + 1] >= '0' && sValue[i + 1] <= '9')
                {
                    ByteValue = Convert.ToByte(sValue[i + 1] - '0');
                }
                else
                {
                    ByteValue = Convert.ToByte(sValue[i + 1] - '7');
                }
                ConvertedArray[j] += ByteValue;

                i += 2;
                j++;
            }

            return ConvertedArray;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String ByteArrayToString(Byte[] InputArray)
        {
            Int32 ArrayLen = InputArray.Length;
            // Inverse of StringToByteArray: each byte becomes two upper-case hex digits, so {0x0A,
            // 0xFF} gives "0AFF". An empty array gives an empty string.
            String String = "";

            for (int i = 0; i < ArrayLen; i++)
            {
                String += InputArray[i].ToString("X2");
            }
            return String;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Byte[] GetDisplayByteStream(String ApdFileName)
        {
            try
            {
                // Display data arrives as hex text in DisplayExport and is turned into bytes. Any
                // failure, including the ApplicationDownloadException from loading, is returned as
                // null.
                ICommProApplication CApp = GetCommProN2Application(ApdFileName);
                return StringToByteArray(CApp.DisplayExport);
            }
            catch
            {
                return null;
            }
        }
        //*********************************************************
        //
        //*********************************************************
        public static String GetSkinID(String ApdFileName)
        {
            try
            {
                // The token is read through the ICommProApplication view of the same object. Any
                // failure returns null instead of throwing.
                ICommProApplicationN2 CApp = GetCommProN2Application(ApdFileName);
                return ((ICommProApplication)CApp).ApplicationToken;
            }
            catch
            {
                return null;
            }
        }
        //*********************************************************
        //
        //*********************************************************
        public static String GetBuilderVersion(String ApdFileName)
        {
            XmlDocument doc;

            doc = new XmlDocument();
            // Loads the file as plain XML, not through the application manager. It takes the first
            // Tool element anywhere below the root and returns the second space-separated word of
            // its text, so "Name 1.2.3" gives "1.2.3". A missing Tool element or a text without a
            // space throws.
            doc.Load(ApdFileName);

            XmlNode rootNode = doc.DocumentElement;

            String xpath = "descendant::Tool";
            String xpath_inner_text = rootNode.SelectSingleNode(xpath).InnerText.Split(new Char[] { ' ' } )[1];

            return xpath_inner_text;
        }
        //*********************************************************
        //
        //*********************************************************

        /// <summary>Extract the application family id from a byte stream</summary>
        /// <param name="ApplicationByteStream">Input Application Byte Stream</param>
        /// <returns>The Family ID</returns>
        public static UInt16 GetApplicationFamilyID(ref Byte[] ApplicationByteStream)
        {
            // Big-endian read of bytes 4 and 5: bytes 0x12 and 0x34 give 0x1234, which is 4660.
            return (ushort)(ApplicationByteStream[4] * 256 + ApplicationByteStream[5]);
        }
        //*********************************************************
        //
        //*********************************************************

        /// <summary>Extract the application customer id from a byte stream</summary>
        /// <param name="ApplicationByteStream">Input Application Byte Stream</param>
        /// <returns>The Customer ID</returns>
        public static UInt16 GetApplicationCustomerID(ref Byte[] ApplicationByteStream)
        {
            // Big-endian read of bytes 6 and 7, the same way as the family id.
            return (ushort)(ApplicationByteStream[6] * 256 + ApplicationByteStream[7]);
        }
        //*********************************************************
        //
        //*********************************************************

        /// <summary>Extract the application application id from a byte stream</summary>
        /// <param name="ApplicationByteStream">Input Application Byte Stream</param>
        /// <returns>The Application ID</returns>
        public static UInt32 GetApplicationID(ref Byte[] ApplicationByteStream)
        {
            // Reads bytes 8 to 11 as one big-endian 32-bit value, so the stream must hold at least
            // 12 bytes.
            return Utils.ConvertByteArrayToUInt32(ref ApplicationByteStream, 8);
        }
        //*********************************************************
        //
        //*********************************************************
        private delegate ICommProApplicationN2 AsyncMethodCaller(String file);

        public static ICommProApplicationN2 GetCommProN2Application(String ApdFilePath)
        {
            ICommProApplicationN2 app = null;

            // The lambda reads the captured ApdFilePath rather than its file parameter. Both hold
            // the same path because BeginInvoke below passes ApdFilePath.
            AsyncMethodCaller getCommProApp_E = new AsyncMethodCaller((file) =>
            {
                ICommProApplicationN2 CommProApp = null;
                // Every exception is swallowed here, so any parse or build failure reaches the
                // caller only as a null result.
                try
                {
                    // A new manager and parse context are created on each call, so repeated calls
                    // share no parsed state.
                    ICommProApplicationManager CommProAppManager = new CommProApplicationManager();
                    IParseContext CommProAppContext = new ParseContext(false);
                    CommProApp = CommProAppManager.BuildCommProApplicationN2(ApdFilePath, CommProAppContext, null);
                }
                catch (JALBERIO.Common.Exceptions.N2Exception)
                {
                }
                catch (Exception)
                {
                }
                  return CommProApp;
            });

            // EndInvoke follows BeginInvoke directly. The caller therefore blocks until the build
            // finishes, and the call behaves synchronously.
            IAsyncResult M = getCommProApp_E.BeginInvoke(ApdFilePath, null, null);
            app = getCommProApp_E.EndInvoke(M);

            // Any build failure ends as this one exception with ApplicationError. Callers cannot
            // tell a missing file from an invalid one.
            if (app == null)
                throw new ApplicationDownloadException(AppDownloadCheckFailure.ApplicationError);
                
            return app;
        }
        //*********************************************************
        //
        //*********************************************************
        public static IN2Profile GetApplicationProfile(String FileName)
        {
            // Convenience overload that discards the skin id returned by the full overload.
            String SkinID;
            return GetApplicationProfile(FileName, out SkinID);
        }
        public static IN2Profile GetApplicationProfile(String FileName, out String SkinID)
        {
            try
            {
                // A null ProtocolProfile marks a loaded file that carries no profile. It is
                // reported as NoProfile, and so is any N2Exception raised inside this try.
                ICommProApplicationN2 app = GetCommProN2Application(FileName);

                // Not a valid APD!
                if (app.ProtocolProfile == null)
                    throw new ProfileExploringException(eExploreProfileCheckFailure.NoProfile);
				
				// The skin id is assigned only on the success path. Every other path leaves the
				// method by throwing.
				SkinID = ((ICommProApplication)app).ApplicationToken;
                return app.ProtocolProfile;
            }
            catch (JALBERIO.Common.Exceptions.N2Exception)
            {
                throw new ProfileExploringException(eExploreProfileCheckFailure.NoProfile);
            }
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean GetApplicationByteStream(String ApdFileName, ref Byte[] ApplicationByteStream)
        {
            // The byte array is filled before the format check, so the caller receives the bytes
            // whether the method returns true or false. The return value is true only for the FULL
            // CDB format.
            ICommProApplication CApp = GetCommProN2Application(ApdFileName);

            ApplicationByteStream = StringToByteArray(CApp.ApplicationExport);
            
			if (CApp.CDBFormat == eCDBApplicationFormat.FULL)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean ZIP_Decompress(Byte[] ZippedByteStream, String FileName)
        {
            // A null file name returns false without touching the compression helper. Any
            // decompression error also returns false.
            if (FileName != null)
            {
                try
                {
                    ZetaCompressionLibrary.CompressionHelper.DecompressFile(ZippedByteStream, FileName);
                    return true;
                }
                catch
                {
                }
            }
            return false;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Byte[] ZIP_Compress(String FileName)
        {
            // Returns the compressed bytes of the file, or null for a null name or any error.
            if (FileName != null)
            {
                try
                {
                    return ZetaCompressionLibrary.CompressionHelper.CompressFile(FileName);
                }
                catch
                {
                }
            }
            return null;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Int32 GetBufferLenFromEnumeration(eBufferLength BufferSize)
        {
            // Maps the four known enum values to their byte counts. Any other value returns 0.
            Int32 iBufferSize = 0;

            switch (BufferSize)
            {
                case eBufferLength.BufferLength_32:
                    iBufferSize = 32;
                    break;
                case eBufferLength.BufferLength_128:
                    iBufferSize = 128;
                    break;
                case eBufferLength.BufferLength_256:
                    iBufferSize = 256;
                    break;
                case eBufferLength.BufferLength_512:
                    iBufferSize = 512;
                    break;
            }
            return iBufferSize;
        }
        //*********************************************************
        //
        //*********************************************************
        public static eBufferLength GetBufferLenFromInt(Int32 iBufLen)
        {
            // Inverse of GetBufferLenFromEnumeration for 32, 128, 256 and 512. Other sizes, for
            // example 64, return the cast value 0xFF.
            eBufferLength BufferSize = (eBufferLength)0xFF;
        
            switch (iBufLen)
            {
                case 32:
                    BufferSize = eBufferLength.BufferLength_32;
                    break;
                case 128:
                    BufferSize = eBufferLength.BufferLength_128;
                    break;
                case 256:
                    BufferSize = eBufferLength.BufferLength_256;
                    break;
                case 512:
                    BufferSize = eBufferLength.BufferLength_512;
                    break;
            }
            return BufferSize;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean CanManageSupportedOperations(UInt16 FamilyID)
        {
            Boolean bRetVal = true;
            // The id is formatted the way the resource is searched: FamilyID 0x1A2 becomes
            // "0x01A2", with four upper-case digits. Names FX05 and FX10 return false. Every other
            // name returns true, including the "Generic Device" fallback for unknown families.
            String Name = Utils.GetResxDeviceName("0x" + FamilyID.ToString("X4"));
            switch(Name)
            {
                case "FX05":
                case "FX10":
                    bRetVal = false;
                    break;
            }

            return bRetVal;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean IsIOMDevice(String FamilyID)
        {
            Boolean bRetVal = false ;
            String Name = Utils.GetResxDeviceName(FamilyID);
           
            // Only the name prefix "XM" counts. Unknown families resolve to "Generic Device" and
            // so return false.
            if (Name.StartsWith("XM"))
            {
                bRetVal = true;
            }

            return bRetVal;
        }
        //******************************************************************
        // Method Name      : SelectXMLNode()
        // Input Arguments  : familyID
        // Output Arguments : XmlNode
        // Function         : Search in the resources file the node related to the familyID in input
        // Exceptions       : /
        //******************************************************************
        public static XmlNode SelectXMLNode(String familyID)
        {
            // Public entry to the same lookup that the GetResx getters use internally.
            return _SelectXMLNode(familyID);
        }
        //*********************************************************
        //
        //*********************************************************
        public static System.Xml.XmlNode SelectDisplayXMLNode(String displayType)
        {
            // Uses the same matching as _SelectXMLNode, but against DisplayInfoResources.xml, with
            // the display type in place of a family id. The resource is reloaded on every call.
            String appName = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name.ToString();
            Stream manifestResourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(appName + ".DisplayInfoResources.xml");
            XmlDocument doc = new XmlDocument();
            doc.Load(manifestResourceStream);
            XmlElement rootNode = doc.DocumentElement;

            foreach (XmlNode node in rootNode.ChildNodes)
            {
                if (node.Attributes != null)
                {
                    // Only the first attribute of each node, taken by position, is read. Its
                    // comma-separated values are compared exactly, and the first matching node in
                    // document order is returned.
                    String[] values = node.Attributes[0].Value.Split(new Char[] { ',' });
                    foreach (String value in values)
                    {
                        if (displayType == value)
                        {
                            return node;
                        }
                    }
                }
            }
            return null;
        }
        //*********************************************************
        //
        //*********************************************************
        public static UInt32 ConvertByteArrayToUInt32(ref Byte[] ByteArray, Int32 StartPosition)
        {
            // Big-endian, most significant byte first: bytes 00 00 01 02 give 258. Four bytes from
            // StartPosition must exist.
            UInt32 Value = (UInt32)ByteArray[StartPosition] * 0x1000000;
            Value += (UInt32)ByteArray[StartPosition + 1] * 0x10000;
            Value += (UInt32)ByteArray[StartPosition + 2] * 0x100;
            Value += (UInt32)ByteArray[StartPosition + 3];

            return Value;
        }
        //*********************************************************
        //
        //*********************************************************
        public static UInt16 ConvertByteArrayToUInt16(ref Byte[] ByteArray, Int32 StartPosition)
        {
            // Two-byte big-endian read: bytes 01 02 give 258.
            UInt16 Value = (UInt16)((UInt16)ByteArray[StartPosition] * (UInt16)0x100);
            Value += (UInt16)ByteArray[StartPosition + 1];

            return Value;
        }
        //*********************************************************
        //
        //*********************************************************
        public static String ConvertByteArrayTostring(ref Byte[] ByteArray, Int32 StartPosition, Int32 MaxLen)
        {
            // Builds a string from bytes, one char per byte, stopping at a zero byte or after
            // MaxLen characters.
            String Chars = "";
        
            if (MaxLen == 0)
            {
                // A MaxLen of 0 becomes -1. The counter then keeps decreasing away from zero, so
                // only a zero byte ends the loop.
                MaxLen = -1;
            }

            do
            {
                // The do-while always appends the first byte, even a zero. The stop test looks at
                // the next byte: bytes 'A', 'B', 0 with MaxLen 0 give "AB", and with MaxLen 1 give
                // "A".
                Chars += (Char)(ByteArray[StartPosition]);
                MaxLen--;
                StartPosition++;
            } while ((MaxLen != 0) && (ByteArray[StartPosition] != 0));
            return Chars;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Char ConvertIntToChar(Int32 Value)
        {
            // Converts one hex digit value to its character: 0 to 9 give digits, 10 to 15 give 'A'
            // to 'F' (12 gives 'C'). Any other value gives 'x'.
            if ((Value >= 0) && (Value <= 9))
            {
                return (Value.ToString())[0];
            }
            else if ((Value >= 10) && (Value <= 15))
            {
                return (Char)(((Int32)'A') + (Value - 10));
            }
            else
            {
                return 'x';
            }
        }
        //*********************************************************
        //
        //*********************************************************
        private static DateTime ConvertoFromFwPackTimeToDateTime(UInt32 JalberioFwTimestamp)
        {
            // Unpacks fields from a 32-bit word: bits 31 to 26 give the year offset added to 2000,
            // 25 to 22 the month, 21 to 17 the day, 16 to 12 the hour, 11 to 6 the minute and 5 to
            // 0 the second. A zero or out-of-range field makes the DateTime constructor throw.
            Int32 year = (Int32)(((JalberioFwTimestamp & 0xFC000000) >> 26) + 2000);
            Int32 month = (Int32)((JalberioFwTimestamp & 0x3C00000) >> 22);
            Int32 day = (Int32)((JalberioFwTimestamp & 0x3E0000) >> 17);
            Int32 hour = (Int32)((JalberioFwTimestamp & 0x1F000) >> 12);
            Int32 minute = (Int32)((JalberioFwTimestamp & 0xFC0) >> 6);
            Int32 second = (Int32)(JalberioFwTimestamp & 0x3f);

            return new DateTime(year, month, day, hour, minute, second);
        }
        //*********************************************************
        //
        //*********************************************************
        public static Byte[] SwapUnsignedInt(UInt32 source)
        {
            // Produces little-endian order, least significant byte first: 0x11223344 gives 44 33
            // 22 11. This is the reverse of WriteUInt32ToFileStream.
            Byte[] swap = {
                              Convert.ToByte(source & 0x000000FF),
                              Convert.ToByte((source & 0x0000FF00) >> 8),
                              Convert.ToByte((source & 0x00FF0000) >> 16),
                              Convert.ToByte((source & 0xFF000000) >> 24)
                          };
            return swap;
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean WriteUInt32ToFileStream(FileStream FileHandler, UInt32 Value)
        {
            try
            {
                // Writes big-endian, most significant byte first. On an error it returns false,
                // and bytes already written stay in the stream.
                FileHandler.WriteByte((byte)((Value & 0xFF000000) >> 24));
                FileHandler.WriteByte((byte)((Value & 0x00FF0000) >> 16));
                FileHandler.WriteByte((byte)((Value & 0x0000FF00) >> 8));
                FileHandler.WriteByte((byte)(Value & 0x000000FF));
                return true;
            }
            catch
            {
                return false;
            }
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean WriteUInt16ToFileStream(FileStream FileHandler, UInt16 Value)
        {
            try
            {
                // Two bytes, high byte first, matching ConvertByteArrayToUInt16.
                FileHandler.WriteByte((byte)((Value & 0xFF00) >> 8));
                FileHandler.WriteByte((byte)(Value & 0x00FF));
                return true;
            }
            catch
            {
                return false;
            }
        }
        //*********************************************************
        //
        //*********************************************************
        public static Boolean WriteByteArrayToFileStreamAsString(FileStream FileHandler, Byte[] Value)
        {
            try
            {
                // Writes the bytes up to the first zero, then one zero terminator. {0x41, 0x00,
                // 0x42} writes 41 00. An array without a zero is written whole and then gets the
                // terminator.
                int length = Value.Length;

                for (int i = 0; i < Value.Length; i++)
                {
                    if (Value[i] == (byte)0x0)
                    {
                        length = i;
                        break;
                    }
                }

                FileHandler.Write(Value, 0, length);
                FileHandler.WriteByte((byte)0x0);
                return true;
            }
            catch
            {
                return false;
            }
        }

        //*********************************************************
        //
        //*********************************************************
        public static Boolean IsServiceSupported(UInt16 RawValue, eServicesList Service)
        {
            Boolean bRetVal = false;

            // A zero raw word reports every service as unsupported. A service value with no case
            // below also returns false.
            if (RawValue != 0)
            {
                switch (Service)
                {
                    case (eServicesList.Events):
                        // Each case tests exactly one mask bit. For example, a raw word of 0x00A0
                        // supports Events (0x0080) and FileSystem (0x0020).
                        if ((RawValue & EVENT_MODE_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;

                    case (eServicesList.FileSystem):
                        if ((RawValue & JCIFS_MODE_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;

                    case (eServicesList.FileTransfer):
                        if ((RawValue & FTP_MODE_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;

                    case (eServicesList.HexMode):
                        if ((RawValue & HEX_MODE_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;

                    case (eServicesList.PassThru):
                        if ((RawValue & PSTHR_MODE_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;

                    case (eServicesList.Trends):
                        if ((RawValue & TREND_MODE_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;
                    case (eServicesList.SeqFwDownload):
                        if ((RawValue & SEQ_FW_DWNLD_MASK) != 0)
                        {
                            bRetVal = true;
                        }
                        break;
                }
            }
            
            return bRetVal;
        }
        //******************************************************************
        // Method Name      : _SelectXMLNode()
        // Input Arguments  : familyID
        // Output Arguments : XmlNode
        // Function         : Search in the resources file the node related to the familyID in input
        // Exceptions       : /
        //******************************************************************
        private static XmlNode _SelectXMLNode(String familyID)
        {
            // The resource name is the executing assembly's name plus ".DeviceInfoResources.xml".
            // The document is loaded anew on every call, so each GetResx getter parses the whole
            // file again.
            String appName = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name.ToString();
            Stream manifestResourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(appName + ".DeviceInfoResources.xml");
            XmlDocument doc = new XmlDocument();
            doc.Load(manifestResourceStream);
            XmlElement rootNode = doc.DocumentElement;

            foreach (XmlNode node in rootNode.ChildNodes)
            {
                // Non-element children such as comments and text have null Attributes, so they are
                // skipped.
                if (node.Attributes != null)
                {
                    // The first attribute, taken by position, lists the ids a node covers. The
                    // first node in document order that lists the id is returned.
                    String[] values = node.Attributes[0].Value.Split(new Char[] { ',' });
                    foreach (var value in values)
                    {
                        if (familyID == value)
                        {
                            return node;
                        }
                    }
                }
            }
            return null;
        }
        //*********************************************************
        //
        //*********************************************************
        private static List<Int32> GetResxAttributesType(String familyID, Int32 region, String AttributeType)
        {
            // Finds the Regions child whose decimal ID equals region, then returns the comma list
            // in the child element named AttributeType. For example, "1,5,12" gives [1, 5, 12].
            // The family must exist in the resource.
            XmlNode node = _SelectXMLNode(familyID);

            foreach (XmlNode RegionsNode in node.SelectSingleNode(RES_CONFIGURATION).SelectSingleNode(RES_REGIONS).ChildNodes)
            {
                if (region == Convert.ToInt32(RegionsNode.Attributes[RES_ID].Value))
                {
                    foreach (XmlNode subNode in RegionsNode)
                    {
                        if (subNode.Name == AttributeType)
                        {
                            String list = subNode.FirstChild.Value;
                            String[] array = list.Split(new Char[] { ',' });
                            List<Int32> coll = new List<Int32>();
                            for (Int32 i = 0; i < array.Length; i++)
                            {
                                coll.Add(Convert.ToInt32(array[i]));
                            }
                            return coll;
                        }
                    }
                    // Once the matching region is found, a missing attribute element returns null
                    // at once, and later regions with the same ID are not examined.
                    return null;
                }
            }
            // Null also when no region matches the requested ID.
            return null;
        }
    }
}
