/*
 * Reads the LONProfile section into a LON profile builder. Parse takes the application ID from the
 * Device element under Configuration. When NetworkProfiles/LONProfile exists, Parse creates the
 * profile from its Header attributes, adds every functional block and then calls ptParseLONItems.
 * That method adds ordinary items as it meets them but holds back items that carry LinkedNVs,
 * adding them and their links only after the whole item list has been read.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the LONProfile section of an XML file.
    /// </summary>
    public class LONProfileParserV4 : ISectionParser
    {
        #region ISectionParser Members

        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.LONProfile; }
        }

        public Version FromVersion
        {
            get { return new Version(4, 0, 0); }
        }

        public Version ToVersion
        {
            get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // If the builder does not expose ILONProfileBuilder, the section is skipped.
            ILONProfileBuilder oLONProfileBuilder = oUnknownBuilder.QueryInterface<ILONProfileBuilder>();
            if (oLONProfileBuilder == null)
            {
                return;
            }

            if (oParseEventHandler != null)
            {
                oParseEventHandler.HandleEvent(eParseEvent.PARSING_LON_PROFILE, 0);
            }

            XPathNavigator oXPathNavigator = oXPathDocument.CreateNavigator();

            XPathNavigator oNavigatorConfiguration = oXPathNavigator.SelectSingleNode("Configuration");

            String strDeviceApplicationID = Utility.GetXmlElementValue(oNavigatorConfiguration, "Device");


            XPathNavigator oNavigatorLONProfile = oNavigatorConfiguration.SelectSingleNode("NetworkProfiles/LONProfile");

            // A document without a LONProfile gets no profile, functional blocks or items.
            if (oNavigatorLONProfile != null)
            {
                XPathNavigator oNavigatorHeader = oNavigatorLONProfile.SelectSingleNode("Header");
                String strProgramID = oNavigatorHeader.GetAttribute("ProgramID", "");
                String strLocation = oNavigatorHeader.GetAttribute("Location", "");

                String strPlugInMappingMode = oNavigatorHeader.GetAttribute("PlugInMappingMode", "");
                String strNodeSelfDocString = oNavigatorHeader.GetAttribute("NodeSelfDocString", "");
                String strUserCPFile = oNavigatorHeader.GetAttribute("UserCPFile", "");

                // Enum.Parse matches the PlugInMappingMode text against the eLONPluginMode names
                // case-sensitively, or accepts a numeric string. A missing or unknown value throws
                // ArgumentException.
                eLONPluginMode ePluginMode = (eLONPluginMode)Enum.Parse(typeof(eLONPluginMode), strPlugInMappingMode);

                // The profile is added before any functional block or item.
                oLONProfileBuilder.AddLONProfile(strDeviceApplicationID, strProgramID, strNodeSelfDocString, ePluginMode, strUserCPFile, strLocation);

                // Loop through all FuncBlocks
                XPathNodeIterator oIteratorFuncBlock = oNavigatorLONProfile.Select("FuncBlocks/FuncBlock");
                while (oIteratorFuncBlock.MoveNext())
                {
                    String strFuncBlockKey = oIteratorFuncBlock.Current.GetAttribute("Key", "");

                    String strFuncBlockName = oIteratorFuncBlock.Current.GetAttribute("Name", "");

                    // The FuncBlock Key is converted to a 64-bit integer here, while items pass
                    // their FuncBlockKey on as a string.
                    oLONProfileBuilder.AddFunctionalBlock(System.Convert.ToInt64(strFuncBlockKey), strFuncBlockName);
                }

                ptParseLONItems(oNavigatorLONProfile, oLONProfileBuilder);
            }

        }

        /// <summary>
        /// Sorts each Item onto one of three paths. Items with a LinkedNVs element are buffered as
        /// LONCPInfo, items with a PointKey are added against that point, and the rest are added
        /// with an SNVT type built by TypeBuilder.
        /// </summary>
        protected void ptParseLONItems(XPathNavigator oNavigatorLONProfile, ILONProfileBuilder oLONProfileBuilder)
        {
            IList<LONCPInfo> oLONCPInfoList = new List<LONCPInfo>();

            XPathNodeIterator oIteratorItem = oNavigatorLONProfile.Select("Items/Item");
            while (oIteratorItem.MoveNext())
            {
                String strItemName = oIteratorItem.Current.GetAttribute("Name", "");
                String strItemIndex = oIteratorItem.Current.GetAttribute("Index", "");
                int iItemIndex = Convert.ToInt32(strItemIndex);
                // IsSystem is true only for the exact text '1', and the item is permanent only for
                // StorageClass 'CP'. Any other value, including a missing attribute, gives false.
                bool oIsSystem = oIteratorItem.Current.GetAttribute("IsSystem", "") == "1";

                bool oIsPermanent = oIteratorItem.Current.GetAttribute("StorageClass", "") == "CP";
                String strSNVT = oIteratorItem.Current.GetAttribute("SNVT", "");
                String strSelfDoc = oIteratorItem.Current.GetAttribute("SelfDoc", "");
                String strDirection = oIteratorItem.Current.GetAttribute("Direction", "");
                // Any Direction other than exactly 'Input', including a missing attribute, is read
                // as Output.
                eDirection oDataDirection = strDirection == "Input" ? eDirection.Input : eDirection.Output;
                String strRawValue = oIteratorItem.Current.GetAttribute("RawValue", "");
                String strFuncblockKey = oIteratorItem.Current.GetAttribute("FuncBlockKey", "");
                String strPointKey = oIteratorItem.Current.GetAttribute("PointKey", "");

                XPathNavigator oNavigatorLinkedNVs = oIteratorItem.Current.SelectSingleNode("LinkedNVs");
                // A LinkedNVs element, even an empty one, sends the item down the deferred path,
                // which takes precedence over a PointKey.
                if (oNavigatorLinkedNVs != null)
                {
                    LONCPInfo oLONCPInfo = new LONCPInfo(strItemName, iItemIndex, oIsSystem, strSNVT, strSelfDoc, strRawValue, strFuncblockKey);
                    oLONCPInfoList.Add(oLONCPInfo);

                    XPathNodeIterator oIteratorLinkedNV = oNavigatorLinkedNVs.Select("LinkedNV");
                    while (oIteratorLinkedNV.MoveNext())
                    {
                        String strIndex = oIteratorLinkedNV.Current.GetAttribute("Index", "");
                        // Each LinkedNV Index is converted to an integer now and kept on the
                        // buffered info until the item itself is added.
                        oLONCPInfo.AddLinkedNV(Convert.ToInt32(strIndex));
                    }
                }
                else if (!String.IsNullOrEmpty(strPointKey))
                {
                    // Point-keyed items use the AddLONItem overload that takes no system flag,
                    // direction, permanence or type.
                    oLONProfileBuilder.AddLONItem(strItemName, iItemIndex, strFuncblockKey, strSelfDoc, strRawValue, strPointKey);
                }
                else
                {
                    IType roSNVT = TypeBuilder.GetInstance().Build(strSNVT);
                    oLONProfileBuilder.AddLONItem(strItemName, iItemIndex, strFuncblockKey, strSelfDoc, strRawValue, oIsSystem, oDataDirection, oIsPermanent, roSNVT);
                }
            }

            // Because CPs must not link to other CPs, SNVTs must be added first
            foreach (LONCPInfo oLONCPInfo in oLONCPInfoList)
            {
                IType roSNVT = TypeBuilder.GetInstance().Build(oLONCPInfo.TypeID);
                // The handle returned for the buffered item is what its linked NV indices are
                // attached to, so the item is added before AddLinkedNV is called.
                IHandle<ILONNetworkItem> oHandle = oLONProfileBuilder.AddLONItem(oLONCPInfo.Name, oLONCPInfo.LONINdex, oLONCPInfo.FuncBlockKey, oLONCPInfo.SelfDoc, oLONCPInfo.RawValue, oLONCPInfo.IsSystem, oLONCPInfo.Direction, oLONCPInfo.IsPermanent, roSNVT);
                IEnumerator<int> oLinkedNVEnum = oLONCPInfo.GetLinkedNVsEnumerator();
                while (oLinkedNVEnum.MoveNext())
                {
                    oLONProfileBuilder.AddLinkedNV(oHandle, oLinkedNVEnum.Current);
                }
            }

        }

        #endregion
    }
}
