using System;
using System.Collections.Generic;

using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Xml;
using JALBERIO.FXCommProN2.Client.Firmware.SubCommands;


namespace JALBERIO.FXCommProN2.Client.Firmware
{
    /// <summary>
    /// Static helpers that identify device families and read per-family firmware settings from the
    /// configuration XML. A family is keyed by a hex string such as "0x0401".
    /// </summary>
    public class FwUtils
    {
        #region ---- CONSTANTS

            /// <summary>
            /// Firmware file names from the configuration are relative to this folder under the
            /// application startup path.
            /// </summary>
            private const string kPATH_FW               = "\\Config\\Firmware\\";
            private const string RES_FW                 = "Firmware";
            private const string RES_FW_DWN_ALLOWED     = "DownloadAllowed";
            private const string RES_FW_FILE_KERNEL     = "FileKernel";
            
            /// <summary>
            /// Kernel Boot Protected
            /// </summary>
            private const string RES_FW_FILE_KERNEL_BP  = "FileKernelBootProtected";        
            private const string RES_FW_FILE_DISP_CAL   = "FileDisplayCalibrations";
            private const string RES_FW_DOWNLOAD_SPEED  = "DownloadSpeed";
            private const string RES_FW_BP_ENABLED      = "BootProtectedEnabled";
            private const string RES_FW_BAUDRATE_FIXED  = "BaudrateFixed";
            private const ushort RECNUM_BOARD_ID        = 0xFFFE;
        #endregion


        #region ---- PUBLIC METHODS
       
        #region Metodos sobre cadenas y datos FXComm
        /// <summary>
        /// Checks if the string or number is numeric.
        /// </summary>
        /// <param name="Expression">Value to check</param>
        /// <returns>Boolean identifying if the value is a number or not</returns>
        public static bool IsNumeric(System.Object Expression)
        {
            bool    isNum;
            double      retNum;

            // The check uses the invariant culture and NumberStyles.Any, so "19200.0" also counts
            // as numeric. A null value becomes an empty string and yields false.
            isNum = Double.TryParse(Convert.ToString(Expression), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out retNum);
            return isNum;
        }
        #endregion

        /// <summary>
        /// Check if given device (N2Address) is allowed to be updated on firmware.
        /// </summary>
        /// <returns>
        /// 
        /// Devices defined as representatives will be the only ones
        /// that can download firmware.
        /// 
        /// Definition:
        ///         Only the first device having in the device table the device of each family with address 1
        ///         
        /// </returns>
        public static bool CheckAddressForFwDownload(IN2Device dev) 
        {
            bool bIsAllowedToFW = true;
            // The cast throws InvalidCastException if dev is not an N2Device. Reading the family
            // also talks to the device, because it identifies it and uploads the board record.
            eFwDeviceFamily Fam = ReadDeviceFamily(((JALBERIO.FXCommProN2.Client.N2Device)dev).N2NetworkDevice);
            // Only FX05 and FX10 are limited to address 1. Every other family, including unknown
            // ones, is allowed.
            switch (Fam)
            {
                // N30 devices: Both families forced to always download with address 1,
                // Although having two different families and two different firmware builds.
                case eFwDeviceFamily.eFX_Family_05:
                case eFwDeviceFamily.eFX_Family_10:

                    // The address is compared as a string, so it must be exactly "1".
                    if (dev.N2Address != "1")
                        bIsAllowedToFW = false;

                    break;
            }

            return bIsAllowedToFW;
        }


        
        /// <summary>
        /// Checks if any of the device families supports the N15 boot protect procedure
        /// </summary>
        /// <returns>boolean value</returns>
        public static bool FwBootProtectedAnyone()
        {
            bool returnedValue = false;
            List<eFwDeviceFamily> eList = new List<eFwDeviceFamily>();

            // This operation became necessary because the enum can become in the future of
            // an arbitrary set of values.
            foreach (int i in Enum.GetValues(typeof(eFwDeviceFamily)))
            {
                eList.Add((eFwDeviceFamily)i);
            }

            foreach (eFwDeviceFamily devF in eList)
            {
                if (FwBootProtectedEnabled(FwUtils.ReadDeviceFamilyId(devF)))
                {
                    returnedValue = true;
                    break;
                }
            }

            return returnedValue;
        }



        /// <summary>
        /// Sets the communications interface timeout for fw download
        /// </summary>
        /// <param name="networkDevice">device having interface</param>
        /// <param name="newTimeout">new timeout</param>
        /// <returns>original timeout as integer</returns>
        public static int SetInterfaceTimeout(IN2NetworkDevice networkDevice, int newTimeout)
        {
            int currentTimeout, currentRetries;
            // The retry count is kept as it is; only the timeout changes. The old timeout is
            // returned so the caller can restore it.
            networkDevice.GetNetworkParameters(out currentTimeout, out currentRetries);
            networkDevice.SetNetworkParameters(newTimeout, currentRetries);
            return currentTimeout;
        }

        
        
        /// <summary>
        /// Identifies if the device family can be downloaded with firmware.
        /// </summary>
        /// <param name="FamilyID">device family</param>        
        public static bool FwCanDownload(ushort FamilyID)
        {
            bool returnedValue = false;

            // The ID is formatted as four uppercase hex digits to match the configuration keys.
            // Example: 0x0401 becomes "0x0401".
            returnedValue = _GetResxFwCanDownload("0x" + FamilyID.ToString("X4"));

            return returnedValue;
        }

        

        public static bool FwBaudrateOk(string FamilyID, int baudRate, out int RequestedBaudrate)
        {
            bool returnedValue = false;

            returnedValue = _GetResxFwBaudrateOk(FamilyID, baudRate, out RequestedBaudrate);

            return returnedValue;
        }


        /// <summary>
        /// Gets the XML file path for download the Boot Protected Kernel
        /// </summary>
        /// <param name="deviceFamily">device family</param>
        /// <returns>File path as string</returns>
        public static string FwKernelBootProtectedFile(eFwDeviceFamily deviceFamily) 
        {
            string returnedValue = String.Empty;
            string path = System.Windows.Forms.Application.StartupPath;

            #region ---- Convert DeviceFamily to HexFamily ID
        
            // The same ID formatting is used here as in every other lookup. A family with no
            // mapping gives "0x0000".
            ushort familyID = Convert.ToUInt16(ReadDeviceFamilyId(deviceFamily));
            string sFamily = "0x" + familyID.ToString("X4");

            #endregion

            returnedValue = _GetResxFwFileKernelBootProtected(sFamily);

            // The path is built only when a file name is configured. Otherwise the empty string is
            // returned, so callers must test for it rather than check the file on disk.
            if (returnedValue != String.Empty)
                returnedValue = path + FwUtils.kPATH_FW + returnedValue;

            return returnedValue;
        }


        /// <summary>
        /// Identifies if the device family supports the boot protected download.
        /// </summary>
        /// <param name="FamilyID">device family as hex string</param>
        public static bool FwBootProtectedEnabled(string FamilyID)
        {
            bool returnedValue = false;

            returnedValue = _GetFwResxBootProtectedEnabled(FamilyID);

            return returnedValue;
        }


        /// <summary>
        /// Identifies if the device family supports the boot protected download.
        /// </summary>
        /// <param name="FamilyID">device family</param>
        public static bool FwBootProtectedEnabled(ushort FamilyID)
        {
            bool returnedValue = false;

            returnedValue = _GetFwResxBootProtectedEnabled("0x" + FamilyID.ToString("X4"));

            return returnedValue;
        }


        /// <summary>
        /// Gets the XML file path for download the kernel
        /// </summary>
        /// <param name="deviceFamily">device family ID</param>
        /// <returns>File path as string</returns>
        public static string FwKernelAllFile(eFwDeviceFamily deviceFamily)
        {
            string returnedValue = String.Empty;
            string path = System.Windows.Forms.Application.StartupPath;

            #region ---- Convert DeviceFamily to HexFamily ID
            
            ushort familyID = Convert.ToUInt16(ReadDeviceFamilyId(deviceFamily));
            string sFamily = "0x" + familyID.ToString("X4");

            #endregion

            returnedValue = _GetResxFwFileKernelAll(sFamily);

            if (returnedValue != String.Empty)
                returnedValue = path + FwUtils.kPATH_FW + returnedValue;

            return returnedValue;
        }

        /// <summary>
        /// Get the full path for mui2 or mui3 kernel file upgrade.
        /// </summary>
        /// <param name="devFamily">The device family.</param>
        /// <returns>The full path for given device family</returns>
        public static string FwDisplayKernelAllFile(eFwDeviceFamily devFamily)
        {
            string returnedValue = String.Empty;
            string path = System.Windows.Forms.Application.StartupPath;

            // Only MUI2 and MUI3 have a display family name, so other families find no display
            // entry.
            returnedValue = _GetDisplayResxFwFileKernelAll(devFamily);

            if (returnedValue != String.Empty)
                returnedValue = path + FwUtils.kPATH_FW + returnedValue;

            return returnedValue;
        }


        /// <summary>
        /// Gets the XML file path for download the display calibration file
        /// </summary>
        /// <param name="deviceFamily">device family</param>
        /// <returns>File path as string</returns>
        public static string FwDispCalFile(eFwDeviceFamily deviceFamily)
        {
            string returnedValue = String.Empty;
            string path = System.Windows.Forms.Application.StartupPath;

            #region ---- Convert DeviceFamily to HexFamily ID
            
            ushort familyID = Convert.ToUInt16(ReadDeviceFamilyId(deviceFamily));
            string sFamily = "0x" + familyID.ToString("X4");

            #endregion

            returnedValue = _GetResxFwFileDispCal(sFamily);

            if (returnedValue != String.Empty)
                returnedValue = path + FwUtils.kPATH_FW + returnedValue;

            return returnedValue;
        }

        /// <summary>
        /// Gets the download speed depending on device family
        /// </summary>
        /// <param name="deviceFamily">device family</param>
        /// <returns>Value of eFwBaudRate enumeration depending on device family</returns>
        public static eFwBaudRate FwDownloadSpeed(eFwDeviceFamily deviceFamily)
        {
            // Defaults to 19200 when the setting is missing or not numeric.
            eFwBaudRate returnedValue = eFwBaudRate.e19200;
            string result = String.Empty;

            #region ---- Convert DeviceFamily to HexFamily ID
            
            ushort familyID = Convert.ToUInt16(ReadDeviceFamilyId(deviceFamily));
            string sFamily = "0x" + familyID.ToString("X4");

            #endregion

            result = _GetResxFwDownloadSpeed(sFamily);

            if (IsNumeric(result))
            {
                // The match is on the exact text, so a numeric value that is not one of these four
                // strings (for example "19200.0") also falls back to 19200.
                switch (result)
                {
                    case "4800":
                        returnedValue = eFwBaudRate.e4800;
                        break;
                    case "9600":
                        returnedValue = eFwBaudRate.e9600;
                        break;
                    case "19200":
                        returnedValue = eFwBaudRate.e19200;
                        break;
                    case "38400":
                        returnedValue = eFwBaudRate.e38400;
                        break;
                    default:
                        returnedValue = eFwBaudRate.e19200;
                        break;
                }
            }

            return returnedValue;
        }

        /// <summary>
        /// Gets the download speed depending on device family
        /// </summary>
        /// <param name="devFamily">device family</param>
        /// <returns>Value of eFwBaudRate enumeration depending on device family</returns>
        public static eFwBaudRate FwDisplayDownloadSpeed(eFwDeviceFamily devFamily)
        {
            eFwBaudRate returnedValue = eFwBaudRate.e19200;

            string result = String.Empty;

            result = _GetDisplayResxFwDownloadSpeed(devFamily);

            if (IsNumeric(result))
            {
                switch (result)
                {
                    case "4800":
                        returnedValue = eFwBaudRate.e4800;
                        break;
                    case "9600":
                        returnedValue = eFwBaudRate.e9600;
                        break;
                    case "19200":
                        returnedValue = eFwBaudRate.e19200;
                        break;
                    case "38400":
                        returnedValue = eFwBaudRate.e38400;
                        break;
                    default:
                        returnedValue = eFwBaudRate.e19200;
                        break;
                }
            }

            return returnedValue;
        }

        /// <summary>
        /// Transforms eFwDeviceFamily enumeration to ushort HID family.
        /// </summary>
        /// <param name="devFamily">enumerative value</param>
        /// <returns>ushort value</returns>
        public static ushort ReadDeviceFamilyId(eFwDeviceFamily devFamily)
        {
            ushort familyID = 0;

            switch (devFamily)
            {
                case eFwDeviceFamily.eFX_Family_05:
                    familyID = 0x0210;
                    break;
                case eFwDeviceFamily.eFX_Family_06:     //  FX5010
                    familyID = 0x07;
                    // 0x07 shifted left by 8 gives 0x0700.
                    familyID = (ushort)(familyID<<8);
                    break;
                case eFwDeviceFamily.eFX_Family_07:     //  FX10 & FX20
                    familyID = 0x09;
                    // 0x09 shifted left by 8 gives 0x0900.
                    familyID = (ushort)(familyID<<8);
                    break;
                case eFwDeviceFamily.eFX_Family_10:
                    familyID = 0x0301;
                    break;
                case eFwDeviceFamily.eFX_Family_14:
                    familyID = 0x0801;
                    break;
                case eFwDeviceFamily.eFX_Family_15:
                    
                    //  FX15          
                    //
                    //  Especial Attention to 0x0401 Alg Id.
                    //  This identifies an FX15 VTMS with limited resources,
                    //  as did the 17.49 version for CV5000 or HUB.
                    //  VTMS extended resources identifies as 0x0402.
                    familyID = 0x0401;
                    break;
                    
                case eFwDeviceFamily.eFX_Family_16:
                case eFwDeviceFamily.eFX_Family_16Plus:
                    // FX16 and FX16Plus share one ID, so their configuration entries are the same.
                    familyID = 0x0501;
                    break;
                case eFwDeviceFamily.eFX_Family_MD20:
                    familyID = 0x0600;
                    break;
                case eFwDeviceFamily.eFX_Family_VMA:
                    familyID = 0x0A01;
                    break;
            }

            // A family with no case here returns 0.
            return familyID;
        }        

        /// <summary>
        /// Identify the device family by a connected device.
        /// </summary>
        /// <param name="networkDevice">The device connected</param>
        /// <returns>device family</returns>
        public static eFwDeviceFamily ReadDeviceFamily(IN2NetworkDevice networkDevice)
        {
            try
            {
                byte[] returnedArray;
                byte[] result = new byte[2];
                int b;
                // The device is identified first, then the board-ID record is uploaded. Bytes 6
                // and 7 of that record hold the family ID in big-endian order.
                networkDevice.IdentifyDevice(out b,networkDevice.GetTimeout());

                returnedArray = networkDevice.UploadRecord(FwUtils.RECNUM_BOARD_ID);
                Array.Copy(returnedArray, 6, result, 0, 2);
                return _getFamilyFromDeviceID(result, networkDevice);
            }
            catch (Exception ex)
            {
                // The exception is rethrown as a plain Exception with only the message. The
                // original type, such as N2Exception, and its stack trace are lost to callers.
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Gets the value of baudrate in enumerative from integer baudrate
        /// </summary>
        /// <param name="baudSpeed">baudrate in integer</param>
        /// <returns>baudrate enumeration value as individual</returns>
        public static eFwBaudRate FwGetBaudRateEnum(int baudSpeed)
        {
            // An unsupported rate maps to 9600 here, while the speed read from configuration falls
            // back to 19200.
            eFwBaudRate eRate = eFwBaudRate.e9600;
            
            switch (baudSpeed)
            {
                case 4800:
                    eRate = eFwBaudRate.e4800;
                    break;
                case 9600:
                    eRate = eFwBaudRate.e9600;
                    break;
                case 19200:
                    eRate = eFwBaudRate.e19200;
                    break;
                case 38400:
                    eRate = eFwBaudRate.e38400;
                    break;
            }

            return eRate;
        }
        
        /// <summary>
        /// Gets the baudrate value in integer depending on enum value
        /// </summary>
        /// <param name="eRate">enumerative value</param>
        /// <returns>baudrate in integer</returns>
        public static int FwGetBaudRateSpeed(eFwBaudRate eRate)
        {
            int sRate = 9600;

            switch (eRate)
            {
                case eFwBaudRate.e4800:
                    sRate = 4800;
                    break;
                case eFwBaudRate.e9600:
                    sRate = 9600;
                    break;
                case eFwBaudRate.e19200:
                    sRate = 19200;
                    break;
                case eFwBaudRate.e38400:
                    sRate = 38400;
                    break;
                default:
                    sRate = 9600;
                    break;
            }

            return sRate;
        }
 

        /// <summary>
        /// Gets device family depending on device family id
        /// </summary>
        /// <param name="familyID">ID of given family</param>
        /// <param name="networkDevice">Network device</param>
        /// <returns>Enum|DeviceFamily</returns>
        public static eFwDeviceFamily ReadDeviceFamily(string familyID, IN2NetworkDevice networkDevice)
        {
            return _getFamilyFromDeviceID(familyID, networkDevice);       
        }


        /// <summary>
        /// Identifies the FX15 Family ID
        /// </summary>
        /// <param name="familyID">Given FamilyID</param>
        /// <returns>true if matched. false if no</returns>
        public static bool IsFx15(string familyID)
        {
            bool returnedValue = false;

            #region ---- IS FX15?
            // A null ID returns false.
            if (familyID != null)
            {
                switch (familyID)
                {
                    // Deprecated libre-fw-v17.45 & extended-fw-v17.45
                    case "0x0401":
                    // IP FX15 / FWDisp =! 0.0.0
                    case "0x0402":
                    // IP FX15 / FWDisp == 0.0.0
                    case "0x0403":
                        returnedValue = true;
                        break;

                    default:
                        returnedValue = false;
                        break;
                }
            }
            #endregion

            return returnedValue;
        }
 

        /// <summary>
        /// 
        /// Identifies if the device model can download firmware on himself and on children within the same
        /// downloading session.
        /// 
        /// A true means that the FW can be downloaded to him and children.
        /// A false means that is not implemented yet in the Server Interface and the only
        /// device that can be downloaded is the root device.
        /// 
        /// This method must be maintenance until all devices can be multi downloaded.
        /// </summary>
        /// <param name="familyID">Device ID</param>
        public static bool MultiDwnFwAllowed(string familyID)
        {
            bool returnedValue = false;

            // FX05 and FX10 IDs return false. Every other string, including unknown IDs and null,
            // returns true.
            switch (familyID)
            {
                case "0x0210":
                case "0x0211":
                case "0x0212":
                case "0x0213":
                case "0x0214":
                case "0x0215":
                case "0x0216":
                case "0x0217":
                case "0x0218":

                    returnedValue = false;      //  FX05
                    break;

                case "0x0301":
                case "0x0311":
                    returnedValue = false;      //  FX10
                    break;

                default:
                    returnedValue = true;
                    break;
            }

            return returnedValue;
        }

        #endregion

        #region ---- PRIVATE METHODS

        private static eFwDeviceFamily _getFamilyFromDeviceID(string familyID, IN2NetworkDevice networkDevice)
        {
            eFwDeviceFamily returnedValue;

            // Each ID maps to one family. An ID not listed gives eFX_Family_Unknown.
            switch (familyID)
            {
                // FX05
                case "0x0210":
                case "0x0211":
                case "0x0212":
                case "0x0213":
                case "0x0214":
                case "0x0215":
                case "0x0216":
                case "0x0217":
                case "0x0218":
                    returnedValue = eFwDeviceFamily.eFX_Family_05;
                    break;

                // FX5010
                case "0x0700":
                case "0x0701":
                    returnedValue = eFwDeviceFamily.eFX_Family_06;
                    break;

                // FX10/FX20                    
                case "0x0900":
                case "0x0901":
                    returnedValue = eFwDeviceFamily.eFX_Family_07;
                    break;

                // FX10                
                case "0x0301":
                case "0x0311":
                    returnedValue = eFwDeviceFamily.eFX_Family_10;
                    break;

                // FX14
                case "0x0801":
                    returnedValue = eFwDeviceFamily.eFX_Family_14;
                    break;

                // FX15
                case "0x0401":
                case "0x0402":
                case "0x0403":
                    returnedValue = eFwDeviceFamily.eFX_Family_15;
                    break;

                // FX16
                case "0x0501":

                    #region ---- StreamlinedFx16
                    //
                    //  Detection of Streamlnedx16 by reading record 65527.
                    //
                   
                    bool ismuifamily = false;
                    byte[] sinke;
                    try
                    {
                         // A failed upload of record 65527 counts as the FX16 family. Any
                         // exception here is taken as that answer and is not passed on.
                         sinke = networkDevice.UploadRecord(65527);
                        ismuifamily = false;
                    }
                    catch
                    {
                        ismuifamily = true;
                    }


                    if (ismuifamily)
                    {
                        returnedValue = eFwDeviceFamily.eFX_Family_16;
                        

                    }
                    else
                    {
                        //
                        //  record 65532 contine un valor q identifica a un Streamlined FX16
                        //
                        byte[] ressss;
                        // Record 65532 is read only when 65527 answered. Its first two bytes, read
                        // big-endian, equal 0x0503 on an FX16Plus.
                        ressss = networkDevice.UploadRecord(65532);
                        short sp = _Int16FromBigEndian(ressss, 0, 2);
                        if (sp == 0x0503)       
                        {
                            returnedValue = eFwDeviceFamily.eFX_Family_16Plus;
                        }
                        else
                        {
                            returnedValue = eFwDeviceFamily.eFX_Family_16;
                        }
                    }
                    #endregion
                    break;

                // MD20
                case "0x0600":
                case "0x0601":
                case "0x0602":
                case "0x0603":
                case "0x0604":
                case "0x0605":
                    returnedValue = eFwDeviceFamily.eFX_Family_MD20;
                    break;

                //  VMA935
                case "0x0A01":
                case "0x0A02":
                case "0x0A03":
                    returnedValue = eFwDeviceFamily.eFX_Family_VMA;
                    break;

                default:
                    returnedValue = eFwDeviceFamily.eFX_Family_Unknown;
                    break;
            }
            
            return returnedValue;            
        }

        private static eFwDeviceFamily _getFamilyFromDeviceID(byte[] deviceIDArray, IN2NetworkDevice networkDevice)
        {
            eFwDeviceFamily returnedValue;

            short id = _Int16FromBigEndian(deviceIDArray, 0, 2);
            // Example: bytes {0x04, 0x01} give "0x0401". An ID above 0x7FFF becomes a negative
            // short, but X4 still prints its four 16-bit hex digits.
            string stringID = "0x" + id.ToString("X4");

            returnedValue = _getFamilyFromDeviceID(stringID, networkDevice);

            return returnedValue;
        }
 
        private static short _Int16FromBigEndian(byte[] buffer, int startIndex, int bytesToConvert)
        {
            long     returnvalue = 0;
            for (int i = 0; i < bytesToConvert; i++)
            {
                // Bytes are combined most significant first. The buffer must hold startIndex +
                // bytesToConvert bytes.
                returnvalue = (returnvalue << 8) | buffer[startIndex + i];
            }

            return (short)returnvalue;
        }
 
        private static bool    _GetFwResxBootProtectedEnabled(string familyID)
        {
            bool returnedValue = false;
            XmlNode auxNode;
             
            auxNode = Utils.SelectXMLNode(familyID);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_BP_ENABLED);

            if (auxNode != null)
                returnedValue = Convert.ToBoolean(auxNode.InnerText);
            
            return returnedValue;        
        }
 

        private static string  _GetResxFwFileKernelBootProtected(string familyID)
        {
            string returnedValue=String.Empty;
            XmlNode auxNode;
                                                
            auxNode  = Utils.SelectXMLNode(familyID);

            if (auxNode!=null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_FILE_KERNEL_BP);

            if (auxNode != null)
                returnedValue = auxNode.InnerText;

            return returnedValue;
        }


        private static string  _GetResxFwFileKernelAll(string familyID)
        {
            string returnedValue=String.Empty;
            XmlNode auxNode;

            auxNode  = Utils.SelectXMLNode(familyID);

            if (auxNode!=null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_FILE_KERNEL);

            if (auxNode != null)
                returnedValue = auxNode.InnerText;

            return returnedValue;
        }

        private static string _GetDisplayResxFwFileKernelAll(eFwDeviceFamily devFamily)
        {
            string returnedValue = String.Empty;
            XmlNode auxNode;

            string _family = _GetResxDisplayFamily(devFamily);

            auxNode = Utils.SelectDisplayXMLNode(_family);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_FILE_KERNEL);

            if (auxNode != null)
                returnedValue = auxNode.InnerText;

            return returnedValue;
        }


        private static string _GetResxFwFileDispCal(string familyID)
        {
            string returnedValue=String.Empty;
            XmlNode auxNode;

            auxNode = Utils.SelectXMLNode(familyID);

            if (auxNode!=null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_FILE_DISP_CAL);

            if (auxNode != null)
                returnedValue = auxNode.InnerText;

            return returnedValue;
        }

        private static string _GetDisplayResxFwDownloadSpeed(eFwDeviceFamily devFamily)
        {
            string returnedValue = String.Empty;
            XmlNode auxNode;

            string _family = _GetResxDisplayFamily(devFamily);

            auxNode = Utils.SelectDisplayXMLNode(_family);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_DOWNLOAD_SPEED);

            if (auxNode != null)
                returnedValue = auxNode.InnerText;

            return returnedValue;
        }

        /// <summary>
        /// Only MUI2 and MUI3 have display names. Every other family gets an empty name.
        /// </summary>
        private static string _GetResxDisplayFamily(eFwDeviceFamily devFamily)
        {
            string returnedValue = String.Empty;

            switch (devFamily)
            {
                case eFwDeviceFamily.eFX_Family_MUI2:
                    returnedValue = "MUI2";
                    break;

                case eFwDeviceFamily.eFX_Family_MUI3:
                    returnedValue = "MUI3";
                    break;
            }

            return returnedValue;
        }

        private static string _GetResxFwDownloadSpeed(string familyID)
        {
            string returnedValue=String.Empty;
            XmlNode auxNode;

            auxNode = Utils.SelectXMLNode(familyID);

            if (auxNode!=null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_DOWNLOAD_SPEED);

            if (auxNode != null)
                returnedValue = auxNode.InnerText;

            return returnedValue;
        }

        private static bool _GetResxFwCanDownload(string familyID)
        {
            bool returnedValue=false;
            XmlNode auxNode;

            auxNode = Utils.SelectXMLNode(familyID);

            if (auxNode!=null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_DWN_ALLOWED);

            if (auxNode != null)
                returnedValue = Convert.ToBoolean(auxNode.InnerText);

            return returnedValue;
        }

        /// <summary>
        /// A family with no fixed baud rate accepts any rate and keeps the requested rate
        /// unchanged.
        /// </summary>
        private static bool _GetResxFwBaudrateOk(string familyID, int baudRateSpeed, out int Requestedbaudrate)
        {
            bool returnedValue = true;
            bool fixedBaud = false;
            int fixedRate = 0;
            Requestedbaudrate = baudRateSpeed;

            XmlNode auxNode;
            
            auxNode = Utils.SelectXMLNode(familyID);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW);

            if (auxNode != null)
                auxNode = auxNode.SelectSingleNode(RES_FW_BAUDRATE_FIXED);

            if (auxNode != null)
                fixedBaud = Convert.ToBoolean(auxNode.InnerText);


            if (fixedBaud)
            {
                // A fixed rate needs a numeric DownloadSpeed entry. Otherwise Convert.ToInt32
                // throws. Example: if the fixed rate is 38400 and 19200 is asked for, the method
                // returns false with Requestedbaudrate set to 38400.
                fixedRate = Convert.ToInt32((_GetResxFwDownloadSpeed(familyID)));
                                
                Requestedbaudrate = fixedRate;
                
                if (fixedRate != baudRateSpeed)
                    returnedValue = false;
                else
                    returnedValue = true;
            }
            return returnedValue;
        }

        #endregion
    }  
}
