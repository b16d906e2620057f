/*
 * Turns one XML definition of a LON network variable or configuration property into a network item
 * object. The XML overload reads every attribute through pGetXmlAttribValue, validates the values,
 * fills in a default index and resolves the functional block. It then hands off to the parameter
 * overload, which picks the NV, CP or tuning CP class and sets its fields. For tuning CPs it
 * afterwards reads the LinkedNV child nodes and attaches the matching NVs found in the profile.
 * The measure system given to the constructor is applied to numeric raw values and passed on to
 * the profile helper.
 */
using System;
using System.Xml;

using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.UoM;

using JALBERIO.FX.Common;


namespace JALBERIO.FX.Profiles.LON
{
    public class LONNetworkItemFactory
    {
        /// <summary>
        /// Attribute names read from each item node; XML_LINKEDITEMS and XML_LINKEDITEM together
        /// form the relative path to a tuning CP's linked NV children.
        /// </summary>
        protected const string ATTRIBUTE_NAME = "Name";
        protected const string ATTRIBUTE_POINTKEY = "PointKey";
        protected const string ATTRIBUTE_SELFDOC = "SelfDoc";
        protected const string ATTRIBUTE_STORAGECLASS = "StorageClass";
        protected const string ATTRIBUTE_DIRECTION = "Direction";
        protected const string ATTRIBUTE_SNVT = "SNVT";
        protected const string ATTRIBUTE_RAWVALUE = "RawValue";
        protected const string ATTRIBUTE_FUNCTIONALBLOCKKEY = "FuncBlockKey";
        protected const string ATTRIBUTE_LON_INDEX = "Index";
        protected const string ATTRIBUTE_IS_SYSTEM = "IsSystem";
        protected const string ATTRIBUTE_RECEIVE_HEART_BEAT = "ReceiveHeartBeat";
        protected const string XML_LINKEDITEMS = "LinkedNVs";
        protected const string XML_LINKEDITEM = "LinkedNV";
        protected const Char CP_SELECTOR_SEPARATOR = '.';
        protected const string CP_SELFDOC_FLAG = @"\x80";
        /// <summary>
        /// Set once in the constructor; stamped onto numeric values decoded from RawValue and
        /// handed to LONProfileHelper when linked NVs are resolved.
        /// </summary>
        private eMeasureSystem m_eMeasureSystem;

        //MeasureSystem coming from our Application defined through UI for Metric amd Imperial Display.
        public LONNetworkItemFactory(eMeasureSystem MeasureSystem)
        {
            m_eMeasureSystem = MeasureSystem;
        }

        /// <summary>
        /// Checks run in this order: null node, empty Name, a storage class other than NV or CP, a
        /// bad Direction (NV only), then an empty SNVT. Each check throws a LONProfileException
        /// with its own type. Storage class and direction are compared case-insensitively via
        /// ToUpper.
        /// </summary>
        public ILONNetworkItem BuildLONNetworkItem(ILONProfile oLONProfile, XmlNode oXmlNode)
        {
            ILONFunctionalBlock oFuncBlock = null;
            ILONNetworkItem oNetItem = null;

            if (oXmlNode == null)
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);
            }

            // read the network variable information from the xml definition
            string strName = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_NAME);
            string strPointKey = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_POINTKEY);
            string strSelfDoc = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_SELFDOC);
            string strStorageClass = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_STORAGECLASS);
            string strDirection = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_DIRECTION);
            string strSNVT = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_SNVT);
            string strRawValue = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_RAWVALUE);
            string strFuncBlockKey = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_FUNCTIONALBLOCKKEY);
            string strLonIndex = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_LON_INDEX);
            string strIsSystem = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_IS_SYSTEM);
            // Only the exact text "1" enables the heartbeat, so "true" or "01" yield false; the
            // same rule applies to IsSystem below.
            bool bReceiveHeartBeat = this.pGetXmlAttribValue(oXmlNode, ATTRIBUTE_RECEIVE_HEART_BEAT) == "1";


            // items are required to have names and SNVTs
            if (strName == "")
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.NameAttributeEmpty);
            }
            if (strStorageClass.ToUpper() != "NV" && strStorageClass.ToUpper() != "CP") 
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.StorageClassNotSupported);
            }
            // Direction is validated only for NV items; CP items may have any Direction or none,
            // because the overload forces them to Input.
            if (strDirection.ToUpper() != "INPUT" && strDirection.ToUpper() != "OUTPUT" && strStorageClass.ToUpper() == "NV")
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.DirectionNotSupported);
            }
            if (strSNVT == "")
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.SNVTTypeAttributeEmpty);
            }
            // A missing or empty Index defaults to the size of the matching collection when this
            // call runs. For example, with 5 NV items already in the profile, a new NV gets index
            // 5.
            if (string.IsNullOrEmpty(strLonIndex))
            {
                if (strStorageClass.ToUpper() == "NV")
                {
                    strLonIndex = System.Convert.ToString(oLONProfile.NVItems.Count);//We use count if we don't have a value ( 3 column version)
                }
                else
                {
                    strLonIndex = System.Convert.ToString(oLONProfile.CPItems.Count);//We use count if we don't have a value ( 3 column version)
                }
            }

            if (strFuncBlockKey != "")
            {
                // Convert.ToInt64 throws a FormatException for a non-numeric key; an absent key
                // leaves the functional block null.
                oFuncBlock = oLONProfile.FunctionalBlocks.GetFromKey(System.Convert.ToInt64(strFuncBlockKey));
            }

            // For extended versions of the xml definitions,
            // the point key is required for items in online mode only
            if (oLONProfile.PluginMode == eLONPluginMode.ecOnline)
            {
                // In online mode an absent or empty PointKey makes the item unbound, which later
                // marks it OnTheNetwork.
                oNetItem = this.BuildLONNetworkItem(strName,
                                                    strSelfDoc,
                                                    TypeBuilder.GetInstance().Build(strSNVT),
                                                    strRawValue,
                                                    ((strDirection.ToUpper() == "OUTPUT") ? eDirection.Output : eDirection.Input),
                                                    ((strStorageClass.ToUpper() == "NV") ? false : true),
                                                    ((strIsSystem == "1") ? true : false),
                                                    (string.IsNullOrEmpty(strPointKey)),
                                                    System.Convert.ToInt32(strLonIndex),
                                                    oFuncBlock);
            }
            else
            {
                // In offline mode the unbound flag is always false, so only a system item ends up
                // OnTheNetwork.
                oNetItem = this.BuildLONNetworkItem(strName,
                                                    strSelfDoc,
                                                    TypeBuilder.GetInstance().Build(strSNVT),
                                                    strRawValue,
                                                    ((strDirection.ToUpper() == "OUTPUT") ? eDirection.Output : eDirection.Input),
                                                    ((strStorageClass.ToUpper() == "NV") ? false : true),
                                                    ((strIsSystem == "1") ? true : false),
                                                    false,
                                                    System.Convert.ToInt32(strLonIndex),
                                                    oFuncBlock);

                // The heartbeat flag is applied only offline and only to input NVs; output NVs and
                // all CPs ignore ReceiveHeartBeat.
                if ((oNetItem is ILONNetworkNV) && (oNetItem.Direction == eDirection.Input))
                {
                    ((ILONNetworkNV)oNetItem).HasHeartBeat = bReceiveHeartBeat;
                }
            }

            // list of linked nvs are only for tuning cps
            if (oNetItem is ILONTuningCP)
            {
                // Linked NVs are resolved against the profile's current contents, so they are
                // found only if the profile already holds them when this item is built.
                pBuildTuningList(oLONProfile, (ILONTuningCP)oNetItem, oXmlNode);
            }
            return oNetItem;
        }

        /// <summary>
        /// Class selection works as follows: a non-permanent item becomes an LONNetworkNV with the
        /// given direction, a permanent non-system item becomes an LONNetworkCP with config
        /// applicability and device scope, and a permanent system item becomes an
        /// LONNetworkTuningCP. Only permanent items decode a raw value.
        /// </summary>
        public ILONNetworkItem BuildLONNetworkItem(string strName,
                                                   string strSelfDoc,
                                                   IType oType,
                                                   string strRawValue,
                                                   eDirection Direction,
                                                   bool bIsPermanent,
                                                   bool bIsSystem,
                                                   bool bIsUnbound,
                                                   int nLonIndex,
                                                   ILONFunctionalBlock oFuncBlock)
        {

            ILONNetworkItem oNetItem = null;

            if (!bIsPermanent)
            {
                oNetItem = new LONNetworkNV();
                oNetItem.Direction = Direction;
            }
            else
            {
                if (!bIsSystem)
                {
                    oNetItem = new LONNetworkCP(eLONApplicability.ecConfig, eLONScopeCP.ecDevice);
                }
                else
                {
                    oNetItem = new LONNetworkTuningCP();
                }

                if (!string.IsNullOrEmpty(strRawValue))
                {
                    // RawValue is hex text that is turned into bytes and decoded according to the
                    // SNVT type; an absent or empty RawValue leaves Value unset.
                    byte[] bRawData = BaseConverter.HexToByte(strRawValue);
                    oNetItem.Value = Converter.RawToValue(oType, bRawData, true);

                    if (oNetItem.Value is INumericValue)
                    {
                        ((INumericValue)oNetItem.Value).System = m_eMeasureSystem;
                    }
                }

                // CPs are always Input, whatever Direction was passed in.
                oNetItem.Direction = eDirection.Input;
            }
          
            oNetItem.IsSystemVariable = bIsSystem;
            oNetItem.IsPermanent = bIsPermanent;
            oNetItem.Name = strName;
            oNetItem.Type = oType;
            oNetItem.SelfDocumentation = strSelfDoc;
            oNetItem.FunctionalBlock = oFuncBlock;
            oNetItem.LONIndex = nLonIndex;
            // For example, an online NV with no PointKey gives false | true = true, while an
            // offline non-system CP gives false.
            oNetItem.OnTheNetwork = bIsSystem | bIsUnbound;

            // When self-documentation is present, Utility.ParseSelfDocumentation handles the item
            // and the default applicability and scope branches below are skipped. The tuning CP
            // test must come before the general CP test, because a tuning CP is also cast to
            // ILONNetworkCP and would otherwise get device scope.
            if (!string.IsNullOrEmpty(strSelfDoc))
            {
                if (oNetItem is ILONNetworkNV)
                {
                    Utility.ParseSelfDocumentation((ILONNetworkNV)oNetItem);
                }
                else
                {
                    Utility.ParseSelfDocumentation((ILONNetworkCP)oNetItem);
                } 
            }
            else if (oNetItem is ILONTuningCP)
            {
                // Two tuning CP types, matched by the SNVT's numeric id against eLONTuningCPIndex
                // values, get no applicability; every other tuning CP gets config property
                // applicability. All tuning CPs get subnetwork-node scope.
                if (oType.NumericID == System.Convert.ToInt32(eLONTuningCPIndex.ecOutsideAirTemp) ||
                    oType.NumericID == System.Convert.ToInt32(eLONTuningCPIndex.ecAverageOutdoorAirTemp))
                {
                    oNetItem.Applicability = eLONApplicability.ecNone;
                }
                else
                {
                    oNetItem.Applicability = eLONApplicability.ecConfigProperty;
                }
                
                ((ILONNetworkCP)oNetItem).Scope = eLONScopeCP.ecSubNetworkNode;
            }
            else if (oNetItem is ILONNetworkCP)
            {
                oNetItem.Applicability = eLONApplicability.ecConfig;
                ((ILONNetworkCP)oNetItem).Scope = eLONScopeCP.ecDevice;
            }

            return oNetItem;
        }

        /// <summary>
        /// Returns "" rather than null for a missing attribute, which is why callers compare
        /// against ""; an attribute present with an empty value looks the same as a missing one.
        /// </summary>
        private string pGetXmlAttribValue(XmlNode oXmlNode, string strAttributeName)
        {
            string strValue = "";
            if (oXmlNode.Attributes[strAttributeName] != null)
            {
                strValue = oXmlNode.Attributes[strAttributeName].Value;
            }
            return strValue;
        }

        private void pBuildTuningList(ILONProfile oLONProfile, ILONTuningCP oLONTuningCP, XmlNode oXmlNode)
        {
            LONProfileHelper oLONProfileHelper = new LONProfileHelper(oLONProfile, m_eMeasureSystem);
            ILONNetworkItem oLinkedItem = null;
            // The relative XPath selects only LinkedNV elements under this item's own LinkedNVs
            // child.
            XmlNodeList LinkedItemList = oXmlNode.SelectNodes(XML_LINKEDITEMS + "/" + XML_LINKEDITEM);

            for (int i = 0; i < LinkedItemList.Count; i++)
            {
                string sNVIndex = "";
                // The Index attribute is preferred; int.Parse throws on non-numeric text,
                // including an Index attribute that is present but empty.
                if (LinkedItemList[i].Attributes[ATTRIBUTE_LON_INDEX] != null)
                {
                    sNVIndex = LinkedItemList[i].Attributes[ATTRIBUTE_LON_INDEX].Value;
                    oLinkedItem = oLONProfileHelper.GetLonNVFromLonIndex(int.Parse(sNVIndex));
                }

                // Use the name as a fork if a proper LONIndex was not available.
                //-we must deal with a profile that DOES NOT have LONIndex repesenting an old XIF file
                if (sNVIndex == "")
                {
                    // Name is consulted only when no Index attribute exists.
                    string strName = LinkedItemList[i].Attributes[ATTRIBUTE_NAME].Value;
                    oLinkedItem = oLONProfileHelper.GetLONNetworkItemFromLONName(strName);
                }

                // Lookups that return null, or return an item that is not an NV, are skipped
                // silently, so the linked list may hold fewer entries than the XML lists.
                if (oLinkedItem != null && oLinkedItem is ILONNetworkNV)
                {
                    oLONTuningCP.LinkedItems.Add((ILONNetworkNV)oLinkedItem);
                }
            }
        }
    }
}
