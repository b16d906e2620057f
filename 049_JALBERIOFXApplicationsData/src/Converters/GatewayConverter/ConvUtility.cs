using System;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    static class ConvUtility
    {
        /// <summary>
        /// Returns the index of a character occurence in a string
        /// </summary>
        /// <param name="strText">The string to analyse</param>
        /// <param name="cToken">The char to identify</param>
        /// <param name="nOccurence">The occurence to locate</param>
        /// <returns>The index of the n-th occurence of the given character in the given string</returns>
        internal static int GetIndexOf(string strText, char cToken, int nOccurence)
        {
            Check.Assert(nOccurence > 0, "Utility.GetIndexOf() - Invalid value for parameter \"nOccurence\"");

            string strWorkingText = strText;
            int nIndex = -1;
            int nOccurenceFound = 0;
            do
            {
                nOccurenceFound++;
                nIndex = strWorkingText.IndexOf(cToken, nIndex + 1);

                if ((nIndex != -1) && (nOccurenceFound >= nOccurence))
                {
                    return nIndex;
                }

            } while (nIndex != -1);

            return -1;
        }

        /// <summary>
        /// Tries each underscore as a split point from left to right until the prefix names a
        /// device of the object. Returns null when none matches, with the remainder left from the
        /// last split tried.
        /// </summary>
        internal static ConvGwDevice GetDeviceFromObjectItem(ConvGwObject oGwObject, string strObjectItem, out string strRemainder)
        {
            ConvGwDevice oGwDevice;

            int nOccurence = 0;

            string strUserName = null;

            int nLastLocatedIndex = 0;

            strRemainder = "";
            do
            {
                // Traverse the Text until we find a device corresponding to the Gw Object
                oGwDevice = null;

                nOccurence++;
                nLastLocatedIndex = GetIndexOf(strObjectItem, '_', nOccurence);

                if (nLastLocatedIndex == -1)
                {
                    break; // Not found, get out of here!
                }

                strUserName = strObjectItem.Substring(0, nLastLocatedIndex);
                strRemainder = strObjectItem.Substring(nLastLocatedIndex + 1);

                oGwDevice = oGwObject.GetDeviceFromUserName(strUserName);

            } while (oGwDevice == null);

            return oGwDevice;
        }

        /// <summary>
        /// Returns the text after the shortest underscore-delimited prefix that is a user name of
        /// the device, or null if no prefix matches.
        /// </summary>
        internal static string GetObjectItemPart(ConvGwDevice oGwDevice, string strText)
        {
            // Initialization
            int nOccurence = 0;

            string strObjectPart = null;
            int nLastLocatedIndex = 0;
            string strGwPointAttribute = null;

            do
            {
                nOccurence++;
                nLastLocatedIndex = ConvUtility.GetIndexOf(strText, '_', nOccurence);

                if (nLastLocatedIndex != -1)
                {
                    strObjectPart = strText.Substring(0, nLastLocatedIndex);
                    strGwPointAttribute = strText.Substring(nLastLocatedIndex + 1);
                }
                else
                {
                    return null;
                }
            } while (!oGwDevice.HasUserName(strObjectPart));

            return strGwPointAttribute;
        }
    }
}
