using System;
using System.Collections.Generic;

namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// Contains utility methods and members
	/// </summary>
	internal static class Utility
	{
        #region private methods

        /// <summary>
        /// Checks if there is one of the provided gateway device user names with the provided name.
        /// </summary>
        /// <param name="strText">The name to check</param>
        /// <param name="oGwDeviceList">The collection with gateway devices</param>
        /// <returns>True if the object name is one of the user names in the collection  and false if the object is not any of the user names.</returns>
        static private bool _IsDeviceUserName(string strText, IEnumerable<GwDevice> oGwDeviceList)
        {
            foreach (GwDevice oGwDevice in oGwDeviceList)
            {
                // The first device that knows the name ends the search. An empty list yields
                // false.
                if (oGwDevice.HasUserName(strText))
                    return true;
            }
            return false;
        }
        #endregion //private methods

		/// <summary>
		/// Gets the nth (next) occurrence of a character in a string
		/// </summary>
		/// <param name="strText"></param>
		/// <param name="cToken"></param>
		/// <param name="nOccurence"></param>
		/// <returns></returns>
		internal static int GetIndexOf(string strText, char cToken, int nOccurence)
		{
			// Occurrences are one-based. For "A_B_C" with '_', occurrence 1 gives 1, occurrence 2
			// gives 3, and occurrence 3 gives -1.
			System.Diagnostics.Debug.Assert(nOccurence > 0, "Utility.GetIndexOf() - Invalid value for parameter \"nOccurence\"");
			string strSearch = strText;
			int nIndex = -1;
			int nCounter = 0;
			do
			{
				nCounter++;
				// Each pass resumes just after the previous hit, so overlapping matches are
				// impossible.
				nIndex = strSearch.IndexOf(cToken, nIndex + 1);
				if ((nIndex != -1) && (nCounter >= nOccurence))
				{
					return nIndex;
				}
			}while (nIndex != -1);

			return -1;
		}

		/// <summary>
		/// Gets the Gateway device related to the provided Gateway Object Item
		/// </summary>
		/// <param name="oGwObject"></param>
		/// <param name="strObjectItem">An Object/Item. Eg: "0001_FFR"</param>
		/// <param name="strRemainder">The remainder of the object item. The provided string without the Gateway Device part. Eg: "FFR"</param>
		/// <returns></returns>
		internal static GwDevice GetDeviceFromObjectItem(GwObject oGwObject, string strObjectItem, out string strRemainder)
		{
			GwDevice oGwDevice;
			int nCheck = 0;
			string strDeviceName = null;
			int nIndex = 0;
			strRemainder = "";

			// Device user names may themselves contain underscores, so longer prefixes are tried
			// in turn until one is a device name. For "0001_FFR" the device is "0001" and the
			// remainder is "FFR".
			do
			{
				oGwDevice = null;
				nCheck++;
				nIndex = GetIndexOf(strObjectItem, '_', nCheck);
				if (nIndex != -1)
				{
					strDeviceName = strObjectItem.Substring(0, nIndex);
					strRemainder = strObjectItem.Substring(nIndex + 1);
				}
				else
				{
					// When no prefix matches, the result is null and strRemainder keeps the last
					// split tried. It stays "" if the text has no underscore at all.
					break;
				}
				oGwDevice = oGwObject.GetDeviceFromUserName(strDeviceName);
			} while (oGwDevice == null);
			return oGwDevice;
		}

		/// <summary>
		/// Gets the object/item part of a point key
		/// </summary>
		/// <param name="oGwDevice"></param>
		/// <param name="strText">The full point key</param>
		/// <returns></returns>
		internal static string GetObjectItemPart(GwDevice oGwDevice, string strText)
		{
			int nCheck = 0;
			string strDevicePart = null;
			int nIndex = 0;
			string strObjectItemPart = null;
			// The loop works like GetDeviceFromObjectItem, but it returns only the part after the
			// matching device name. It returns null when no prefix is one of this device's user
			// names.
			do
			{
				nCheck++;
				nIndex = GetIndexOf(strText, '_', nCheck);
				if (nIndex != -1)
				{
					strDevicePart = strText.Substring(0, nIndex);
					strObjectItemPart = strText.Substring(nIndex + 1);
				}
				else
				{
					return null;
				}

			} while (oGwDevice.HasUserName(strDevicePart) == false);
			return strObjectItemPart;
		}

        /// <summary>
        /// Gets the object/item part of a point key
        /// </summary>
        /// <param name="oGwDeviceList"></param>
        /// <param name="strText">The full point key</param>
        /// <returns></returns>
        internal static string GetObjectItemPart(IEnumerable<GwDevice> oGwDeviceList, string strText)
        {
            int nCheck = 0;
            string strDevicePart = null;
            int nIndex = 0;
            string strObjectItemPart = null;
            // Any device in the list may match the prefix. The first prefix that any of them knows
            // decides the split.
            do
            {
                nCheck++;
                nIndex = GetIndexOf(strText, '_', nCheck);
                if (nIndex != -1)
                {
                    strDevicePart = strText.Substring(0, nIndex);
                    strObjectItemPart = strText.Substring(nIndex + 1);
                }
                else
                {
                    return null;
                }

            } while (_IsDeviceUserName(strDevicePart, oGwDeviceList) == false);
            return strObjectItemPart;
        }
	}
}
