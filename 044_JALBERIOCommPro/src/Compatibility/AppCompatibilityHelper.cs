/*
 * Reads an application's compatibility data from an XML file: the firmware version from a
 * FWVersion element under the root, and the family and customer identifiers as four-hex-digit
 * fields inside the text of Export/Header. GetApplicationFWFamilyCustomer loads the document with
 * GetApplicationXmlDoc, then runs the three single-value readers. Each reader resets its output,
 * swallows every exception and reports success as a bool. The byte-array overloads read the same
 * two identifiers from a raw big-endian byte stream, and the string helpers convert between text
 * and bytes with ASCII.
 */
using System;
using System.Xml;
using System.Text;
using System.Xml.XPath;

namespace JALBERIO.CommPro.Compatibility
{
    public class AppCompatibilityHelper
    {
        private const string _className = "AppCompatibilityHelper";
        /// <summary>
        /// Offsets are byte positions. The XML readers double them because the header text holds
        /// two hex characters per byte, so the family field starts at character 8 and the customer
        /// field at character 12.
        /// </summary>
        public const int BYTESTREAM_FAMILY_ID_START_POS  = 4;
        private const int BYTESTREAM_CUSTOMER_ID_START_POS = 6;
        private const int BYTESTREAM_APPLICATION_ID_START_POS = 8;

        /// <summary>
        /// Gets the families and customers ids and the firmware version corresponding to the application contained
        /// in the compacted pofile. 
        /// </summary>
        /// <param name="appFilePath">Path of the xml file in the compacted profile.</param>
        /// <param name="fwVersion">Returned fwVersion information.</param>
        /// <param name="familyId">Returned family identifier of the application.</param>
        /// <param name="customerId">Returned customer identifier of the application.</param>
        /// <returns>True if found, else false.</returns>
        public static bool GetApplicationFWFamilyCustomer(string appFilePath,
                                                          ref string fwVersion,
                                                          ref UInt16 familyId,
                                                          ref UInt16 customerId)
        {
            // Outputs are reset first, so on any failure the caller sees an empty version and zero
            // identifiers rather than stale values.
            fwVersion = string.Empty;
            familyId = 0;
            customerId = 0;
            bool found = false;

            try
            {
                XmlDocument domAppXmlDoc = GetApplicationXmlDoc(appFilePath);
                if (domAppXmlDoc != null)
                {
                    found = GetApplicationFWVersion(domAppXmlDoc, ref fwVersion);
                    // Every reader runs even after an earlier one fails, so any value that can be
                    // found is still filled in, but the result is true only when all three
                    // succeed. For example, a file with a valid header but no FWVersion yields
                    // both identifiers and returns false.
                    if (found)
                    {
                        found = GetApplicationFamilyId(domAppXmlDoc, ref familyId);
                    }
                    else
                    {
                        GetApplicationFamilyId(domAppXmlDoc, ref familyId);
                    }
                    if (found)
                    {
                        found = GetApplicationCustomerId(domAppXmlDoc, ref customerId);
                    }
                    else
                    {
                        GetApplicationCustomerId(domAppXmlDoc, ref customerId);
                    }
                }
            }
            catch (Exception)
            {
            }
            return found;
        }

        public static XmlDocument GetApplicationXmlDoc(string appFilePath)
        {
            XmlDocument domAppXmlDoc = new XmlDocument();
            try
            {
                // Any load failure, such as a missing file or malformed XML, is caught and turned
                // into a null return, which callers check.
                domAppXmlDoc.Load(appFilePath);
            }
            catch (Exception)
            {
                domAppXmlDoc = null;
            }
            return domAppXmlDoc;
        }

        /// <summary>
        /// Looks only for a FWVersion element directly under the root and returns its InnerText. A
        /// null document throws inside the try and yields false with an empty version.
        /// </summary>
        public static bool GetApplicationFWVersion(XmlDocument domDoc, ref string fwVersion)
        {
            fwVersion = string.Empty;
            bool found = false;

            try
            {
                // Get rootelement
                XmlElement rootElement = domDoc.DocumentElement;

                // Select the FWVersion node using XPath
                XmlNode fwVersionNode = rootElement.SelectSingleNode("FWVersion");
                
                if (fwVersionNode != null)
                {
                    fwVersion = fwVersionNode.InnerText;
                    found = true;
                }
            }
            catch (Exception)
            {
            }

            return found;
        }

        public static bool GetApplicationFamilyId(XmlDocument domDoc, ref UInt16 id)
        {
            id = 0;

            bool found = false;


            try
            {
                // Get rootelement
                XmlElement rootElement = domDoc.DocumentElement;

                // Select the Export node using XPath
                XmlNode exportNode = rootElement.SelectSingleNode("Export");

                if (exportNode != null)
                {
                    XmlNode headerNode = exportNode.SelectSingleNode("Header");
                    if (headerNode != null)
                    {
                        try
                        {
                            // Characters 8 to 11 of the header text are parsed as hex, so a header
                            // starting "0102030412345678" gives 0x1234 = 4660. Text shorter than
                            // 12 characters, or non-hex text, throws here and leaves id at 0 with
                            // false.
                            string tempStr = headerNode.InnerText.Substring(AppCompatibilityHelper.BYTESTREAM_FAMILY_ID_START_POS*2, 4);
                            id = UInt16.Parse(tempStr, System.Globalization.NumberStyles.HexNumber);
                            found = true;
                        }
                        catch
                        {
        
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return found;
        }

        public static bool GetApplicationCustomerId(XmlDocument domDoc, ref UInt16 id)
        {
            id = 0;
            bool found = false;

            try
            {
                // Get rootelement
                XmlElement rootElement = domDoc.DocumentElement;

                // Select the Export node using XPath
                XmlNode exportNode = rootElement.SelectSingleNode("Export");
                
                if (exportNode != null)
                {
                    XmlNode headerNode = exportNode.SelectSingleNode("Header");
                    if (headerNode != null)
                    {
                        try
                        {
                            // This uses the same layout as the family reader, four characters
                            // further on: for "0102030412345678", characters 12 to 15 give 0x5678
                            // = 22136.
                            string tempStr = headerNode.InnerText.Substring(AppCompatibilityHelper.BYTESTREAM_CUSTOMER_ID_START_POS*2, 4);
                            id = UInt16.Parse(tempStr, System.Globalization.NumberStyles.HexNumber);
                            found = true;
                        }
                        catch
                        {
                            
                        }
                        
                    }

                }     
            }
            catch (Exception)
            {
            }
            return found;
        }

        /// <summary>
        /// Bytes 4 and 5 are read high byte first, matching the header text order, so 0x12 then
        /// 0x34 gives 0x1234. The array must hold at least 6 bytes or indexing throws.
        /// </summary>
        public static UInt16 GetApplicationFamilyId(ref byte[] appByteStream)
        {
            //Bytes 4 and 5 are the family id bytes in the byte stream
            return (UInt16)((appByteStream[4] * 256) + appByteStream[5]);
        }

        /// <summary>
        /// The same big-endian rule applies to bytes 6 and 7, so the array needs at least 8 bytes.
        /// </summary>
        public static UInt16 GetApplicationCustomerID(ref byte[] ApplicationByteStream)
        {
            //Bytes 6 and 7 are the CustomerID bytes in the byte stream
            return (UInt16)((ApplicationByteStream[6] * 256) +(ApplicationByteStream[7]));
	    }

        /// <summary>
        /// Characters outside the ASCII range are encoded as '?' by the default replacement
        /// behaviour.
        /// </summary>
        public static byte[] StringToByteArray(string str)
        {
            System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();
            return encoding.GetBytes(str);
        }

        public static string ByteArrayToString(byte[] bytes)
        {
            System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();
            // Bytes above 0x7F decode to '?', so a round trip keeps only plain ASCII text.
            char[] chars = System.Text.Encoding.ASCII.GetChars(bytes);
            return new String(chars);
        }
    }
}
