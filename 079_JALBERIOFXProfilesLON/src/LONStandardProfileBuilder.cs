using System;
using System.Xml;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Profiles.LON
{
    /// <summary>
    /// Standard LON Profile Builder
    /// </summary>
    public class LONStandardProfileBuilder
    {
        #region Private Fields
        private string m_strDeviceName = "";
        private eMeasureSystem m_eMeasureSystem = eMeasureSystem.US;
        #endregion

        #region Consructor
        /// <summary>
        /// Constructor LONStandardProfileBuilder.
        /// </summary>
        /// <param name="MeasureSystem">
        /// SI/IP
        /// </param>
        /// <param name="strDeviceName">
        /// Device Name
        /// </param>
        public LONStandardProfileBuilder(eMeasureSystem MeasureSystem, string strDeviceName)
        {
            m_eMeasureSystem = MeasureSystem;
            m_strDeviceName = strDeviceName;
        }
        #endregion Constructor

        #region ILONProfileBuilder Members

        /// <summary>
        /// Builds LON Standard Profile
        /// </summary>
        /// <param name="strFileName">
        /// Name of the profile file.
        /// </param>
        /// <returns>
        /// LON Standard Profile
        /// </returns>
        public ILONProfile Build(String strFileName)
        {
            // Set from the system CPs below; stays null when none of them receives heartbeat.
            ILONTuningCP oLONTuningCPHeartbeat = null;
            bool bFound = false;
            string strProgramID = null;

            // Only the empty string is rejected here; a null name reaches XmlDocument.Load
            // instead.
            if (strFileName == "")
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.FilenameEmpty);
            }

            // The same file is read twice: the standard profile takes the file's items, and the
            // user profile gets the system items first and those items after them.
            ILONProfile oUserProfile, oStandardProfile;
            oUserProfile = new LONProfile(eLONPluginMode.DeviceCommissioning);
            oStandardProfile = new LONProfile(eLONPluginMode.DeviceCommissioning);
            ILONProfileHelper lHelper = new LONProfileHelper(oUserProfile, m_eMeasureSystem);
            // Load the profile
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.Load(strFileName);

            //Now parse the profile and extract the standard items.
            XmlNode oXmlNode = oXmlDoc.SelectSingleNode("LONProfile");
            XmlNode prefixnode = oXmlNode.SelectSingleNode("ProgramID/Prefix");
            // The file holds only the program ID prefix; the device-specific suffix from LONConfig
            // is appended below, and together they must make exactly 16 characters or the
            // LONProgramID constructor throws.
            strProgramID = prefixnode.Attributes[0].Value.ToString();
            // pBuildProfile runs on both profiles so that each gets its own header values and
            // functional blocks.
            pBuildProfile(oStandardProfile, oXmlNode);
            pBuildLONItems(oStandardProfile, oXmlNode.SelectNodes("Items/Item"));
            pBuildProfile(oUserProfile, oXmlNode);

            //Getting the PingenabledCP,ParentNetworkCommandCP of the System from the library 
            //and add that to LON in Build Method . 
            //for Protocol system items in the device profile
            oUserProfile.DeviceCapabilities = new LONDeviceCaps(oUserProfile, m_strDeviceName);
            // Set the Programming ID from the dbase
            strProgramID += LONConfig.GetInstance().GetProgramIDSuffix(m_strDeviceName);
            oUserProfile.ProgramID = new LONProgramID(strProgramID);
            foreach (ILONNetworkNV oNV in oUserProfile.DeviceCapabilities.GetSystemNVs(this.m_eMeasureSystem))
            {
                // Each added item takes the current highest index plus one, so indices keep
                // counting up in the order items are added.
                oNV.LONIndex = lHelper.GetLonIndexMaxValueNVs() + 1; ;
                oUserProfile.NVItems.Add(oNV);
            }

            foreach (ILONTuningCP oCP in oUserProfile.DeviceCapabilities.GetSystemCPs(this.m_eMeasureSystem))
            {
                // System CPs that are not AlwaysCreate are left out, but one can still be kept as
                // the heartbeat CP.
                if (oCP.AlwaysCreate)
                {
                    oCP.LONIndex = lHelper.GetLonIndexMaxValueCPs() + 1;
                    oUserProfile.CPItems.Add(oCP);
                }
                //Get reference of LON HeartbeatCP of the System
                //fix for issue no. 42 and 36 
                if (Utility.IsReceiveHeartBeat(oCP))
                    oLONTuningCPHeartbeat = oCP;
            }

            //Adding and Sorting the parameters specified in the profile branch of datapoint
            //to LON for Standard values
            //Profile for programming the datapoints To Loaded with deafault values
            foreach (LONNetworkNV oNV in oStandardProfile.NVItems)
            {
                oNV.LONIndex = lHelper.GetLonIndexMaxValueNVs() + 1;
                oUserProfile.NVItems.Add(oNV);
                // The heartbeat CP is added once, on the first NV with heartbeat, and then linked
                // to every such NV; if no system CP receives heartbeat, nothing is linked.
                if (oNV.HasHeartBeat && oLONTuningCPHeartbeat != null)
                {
                    if (!bFound)
                    {
                        oLONTuningCPHeartbeat.LONIndex = lHelper.GetLonIndexMaxValueCPs() + 1;
                        oUserProfile.CPItems.Add(oLONTuningCPHeartbeat);
                        bFound = true;
                    }
                    oLONTuningCPHeartbeat.LinkedItems.Add(oNV);
                }
            }
            // Standard CPs get indices after the system CPs and the heartbeat CP.
            foreach (LONNetworkCP oCP in oStandardProfile.CPItems)
            {
                oCP.LONIndex = lHelper.GetLonIndexMaxValueCPs() + 1;
                oUserProfile.CPItems.Add(oCP);
            }

            return oUserProfile;
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Builds the protocol system items.
        /// </summary>
        /// <param name="oLONProfile">The O LON profile.</param>
        /// <param name="oXmlNodeProfile">The O XML node profile.</param>
        private void pBuildProfile(ILONProfile oLONProfile, XmlNode oXmlNodeProfile)
        {
            XmlElement oXmlElementHeader = (XmlElement)oXmlNodeProfile.SelectSingleNode("Header");
            // Header, NodeSelfDocString and UserCPFile must all exist, or this throws a null
            // reference.
            oLONProfile.DeviceSelfDoc = oXmlElementHeader.Attributes["NodeSelfDocString"].Value;
            oLONProfile.CPUserFile = oXmlElementHeader.Attributes["UserCPFile"].Value;
            pBuildFunctionalBlocks(oLONProfile, oXmlNodeProfile.SelectNodes("FuncBlocks/FuncBlock"));
        }

        /// <summary>
        /// Method to Build LONItems
        /// Used Factory Class to Build LONNetworkItem
        /// </summary>
        /// <param name="oLONProfile">
        /// LON Profile
        /// </param>
        /// <param name="oXmlNodeList">
        /// nodelist read from library items file
        /// </param>
        private void pBuildLONItems(ILONProfile oLONProfile, XmlNodeList oXmlNodeList)
        {
            LONNetworkItemFactory networkItemFactory = new LONNetworkItemFactory(m_eMeasureSystem);
            LONNetworkItem oLONItem = null;
            foreach (XmlNode nodeLONItem in oXmlNodeList)
            {
                oLONItem = ((LONNetworkItem)networkItemFactory.BuildLONNetworkItem(oLONProfile, nodeLONItem));
                // Every item read from the profile file is marked as on the network.
                oLONItem.OnTheNetwork = true;
                // Anything that is not an NV is cast to a CP, so the factory must return one of
                // the two.
                if (oLONItem is ILONNetworkNV)
                {
                    oLONProfile.NVItems.Add(((ILONNetworkNV)oLONItem));
                }
                else
                {
                    oLONProfile.CPItems.Add(((ILONNetworkCP)oLONItem));
                }
            }
        }

        /// <summary>
        /// Build Functional Blocks.
        /// </summary>
        /// <param name="oLONProfile">
        /// </param>
        /// <param name="oXmlNodeList">
        /// </param>
        private void pBuildFunctionalBlocks(ILONProfile oLONProfile, XmlNodeList oXmlNodeList)
        {
            Int64 Key;
            string Name;
            foreach (XmlNode nodeFuncBlock in oXmlNodeList)
            {
                // Key must be a decimal integer string; Convert.ToInt64 throws on anything else.
                Key = Convert.ToInt64(nodeFuncBlock.Attributes["Key"].Value);
                Name = nodeFuncBlock.Attributes["Name"].Value;
                ILONFunctionalBlock oLONItem = new LONFunctionalBlock(Key, Name);
                oLONProfile.FunctionalBlocks.Add(oLONItem);
            }
        }
        #endregion
    }
}
