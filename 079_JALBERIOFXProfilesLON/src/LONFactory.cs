namespace JALBERIO.FX.Profiles.LON
{
    using System;
    using System.Collections.Generic;

    using JALBERIO.Common.Network.LON;
    using JALBERIO.Common.Network;
    using JALBERIO.Common.Types;
    using JALBERIO.Common.Items;
    using JALBERIO.Common.UoM;
    using JALBERIO.Common;

    /// <summary>
    /// This class respects the Factory Method Design Pattern
    /// </summary>
    public class LONFactory : ILONFactory
    {
        #region private static members

        /// <summary>
        /// Key 0 marks the system block; LONFunctionalBlockList treats any block whose key is 0 as
        /// the system block and any other key as a primary block.
        /// </summary>
        private const long SYSTEM_FUNCTIONAL_BLOCK = 0;
        /// <summary>
        /// pFirstMap looks the primary block up by this key, so it must match the key of the block
        /// added in CreateLONProfileFastMap.
        /// </summary>
        private const long PRIMARY_FUNCTIONAL_BLOCK = 20000;

        private const string K_NODE_OBJ = "NodeObj";
        private const string K_PRIMARY_FB = "PrimaryFB";

        #endregion

        #region ILONFactory Members

        /// <summary>
        /// Creates a LON Special Configuration Property (SCP)
        /// </summary>
        /// <returns></returns>
        public ILONConfig CreateLonConfig()
        {
            // Returns the shared instance rather than a new object on every call.
            return LONConfig.GetInstance();
        }

        /// <summary>
        /// Creates a new LON profile.
        /// Assign the master device format: "9F-XX-00-XX-XX-XX"
        /// </summary>
        /// <param name="pluginMode">Plugin mode of profile</param>
        /// <returns></returns>
        public ILONProfile CreateLONProfile(string strMasterDeviceID, string strProgramID, string strSelfDoc, eLONPluginMode pluginMode, string strUserCPFile, string strLocation)
        {
            ILONProfile networkProfile = new LONProfile(pluginMode);
            networkProfile.ProgramID = new LONProgramID(strProgramID);
            networkProfile.DeviceSelfDoc = strSelfDoc;
            networkProfile.CPUserFile = strUserCPFile;
            networkProfile.DeviceLocation = strLocation;
            // The capabilities take the profile itself, so ProgramID and the other fields are set
            // first.
            networkProfile.DeviceCapabilities = new LONDeviceCaps(networkProfile, strMasterDeviceID);
            
            return networkProfile;
        }

        /// <summary>
        /// Creates LON Network Profile with fixed number system variables NVs and configuration properties CPs.
        /// </summary>
        /// <param name="strMasterDeviceID">Must be build by a 12 HEX format: 9F-XX-00-XX-XX-XX
        /// Where the first 3 Bytes are the Master Device, following the JALBERIO format: 9F-?  |  Last byte 0, for system variables
        /// and the last 2 Bytes are the Subnet and Node.
        /// See <see cref="JALBERIO.Common.Network.LON.LONProfileHelper"/> for further build information.
        /// </param>
        /// <param name="fileName">Name of File</param>
        /// <returns></returns>
        public ILONProfile CreateLONProfileFixedMap(string strMasterDeviceID, string fileName, eMeasureSystem measureSystem)
        {
            // The builder owns the fixed system NV and CP layout; this method only passes the file
            // name through.
            LONStandardProfileBuilder builder = new LONStandardProfileBuilder(measureSystem, strMasterDeviceID);
            ILONProfile lonProfile = builder.Build(fileName);

            return lonProfile;
        }

        /// <summary>
        /// Creates LON Network Profile with high performance by not checking of data is the same or different.
        /// </summary>
        /// <param name="netProfile">Network Profile even empty</param>
        /// <returns></returns>
        public ILONProfile CreateLONProfileFastMap(string mainDevice, eMeasureSystem measureSystem, INetworkProfile netProfile)
        {
            // A fresh program ID is generated on every call, so two profiles built from the same
            // input get different IDs.
            ILONProgramID programID = this.CreateProgramID();

            // Checked before anything is built, so a null network profile leaves no partial LON
            // profile behind.
            if (netProfile == null)
            {
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);
            }

            // Plugin mode stays unknown and self-doc, CP file and location stay empty; callers
            // fill them in later if needed.
            ILONProfile lonProfile = this.CreateLONProfile(mainDevice, programID.ToString(), "", eLONPluginMode.unknown, "", "");

            ILONProfileHelper profHelper = this.CreateLONProfileHelper(lonProfile, measureSystem);

            // The system block must exist before pFirstMap runs, because mapped items are attached
            // to a block found by key.
            ILONFunctionalBlock oSystemFB = this.CreateFunctionalBlock(SYSTEM_FUNCTIONAL_BLOCK, K_NODE_OBJ);
            ILONFunctionalBlock oPrimFB = this.CreateFunctionalBlock(PRIMARY_FUNCTIONAL_BLOCK, K_PRIMARY_FB);

            lonProfile.FunctionalBlocks.Add(oSystemFB);
            lonProfile.FunctionalBlocks.Add(oPrimFB);

            // Without a master device ID no system NVs or CPs are added, and only the application
            // points are mapped.
            if (!String.IsNullOrEmpty(mainDevice))
            {
                foreach (ILONNetworkNV oSystemNV in lonProfile.DeviceCapabilities.GetSystemNVs(measureSystem))
                {
                    // Each index is one past the current highest, so system NVs are numbered in
                    // order; the max is read again after every Add.
                    oSystemNV.LONIndex = profHelper.GetLonIndexMaxValueNVs() + 1;
                    lonProfile.NVItems.Add(oSystemNV);
                }
                foreach (ILONTuningCP oSystemCP in lonProfile.DeviceCapabilities.GetSystemCPs(measureSystem))
                {
                    // System CPs without AlwaysCreate are skipped here and never added to this
                    // profile.
                    if (oSystemCP.AlwaysCreate)
                    {
                        // Numbered like the NVs, one past the highest CP index present before the
                        // Add.
                        oSystemCP.LONIndex = profHelper.GetLonIndexMaxValueCPs() + 1;
                        lonProfile.CPItems.Add(oSystemCP);
                    }
                }
            }

            // System items are added first, so mapped items take indexes after them; pFirstMap
            // numbers by list count.
            pFirstMap(netProfile, lonProfile, profHelper);

            // Resource indexes are assigned last, after validation has removed any rejected items.
            profHelper.AssignResourceIndex();
            return lonProfile;
        }

        /// <summary>
        /// Creates a Functional Block for a LON profile.
        /// System Functional Block must be inserted 0. Primary must be 20000.
        /// </summary>
        /// <param name="nKey"></param>
        /// <param name="strName"></param>
        /// <returns></returns>
        public ILONFunctionalBlock CreateFunctionalBlock(long nKey, string strName)
        {
            ILONFunctionalBlock lonNetworkFB = new LONFunctionalBlock(nKey, strName);

            return lonNetworkFB;
        }

        /// <summary>
        /// Creates a new LON Network Item.
        /// </summary>
        /// <param name="strName">Name can be changed later. So no need for a create parameter.</param>
        /// <param name="nLONIndex"></param>
        /// <param name="strSelfDoc"></param>
        /// <param name="oFunctionalBlock"></param>
        /// <param name="bIsSystem">System Variables Must be at Start.</param>
        /// <param name="oType"></param>
        /// <param name="strRawValue"></param>
        /// <param name="Direction"></param>
        /// <param name="bIsPermanent">Permanent NVs and CPs are in CP Table if there is a parameter for it.</param>
        /// <returns></returns>
        public ILONNetworkItem CreateLONNetworkItem(String strName, int nLONIndex, String strSelfDoc, ILONFunctionalBlock oFunctionalBlock, Boolean bIsSystem, Boolean bIsPermanent, eDirection Direction, IType oType, string strRawValue, INetworkItem oLinkedNetworkItem)
        {
            // Always built with metric units, whatever measure system the profile uses.
            LONNetworkItemFactory lonNetworkItemBuilder = new LONNetworkItemFactory(eMeasureSystem.SI);

            // Items with no linked network item are built as unlinked NVs.
            bool isUnlinkedNV = oLinkedNetworkItem == null;

            ILONNetworkItem item = lonNetworkItemBuilder.BuildLONNetworkItem(strName, strSelfDoc, oType, strRawValue, Direction, bIsPermanent, bIsSystem, isUnlinkedNV, nLONIndex, oFunctionalBlock);

            item.NetworkItem = oLinkedNetworkItem;

            return item;
        }

        /// <summary>
        /// Creates a LON Profile Helper class that ordanizes and checks the data on the whole profile.
        /// </summary>
        /// <param name="lonProfile"></param>
        /// <param name="measureSystem"></param>
        /// <returns></returns>
        public ILONProfileHelper CreateLONProfileHelper(ILONProfile lonProfile, eMeasureSystem measureSystem)
        {
            ILONProfileHelper lonProfileHelper = new LONProfileHelper(lonProfile, measureSystem);

            return lonProfileHelper;
        }

        /// <summary>
        /// Creates a new LON Tuning Configuration Properties : CP. Usualy not in CP Table due to parameters.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="resourcesIndex"></param>
        /// <returns></returns>
        public ILONTuningCP CreateLONTuningCP(IType type, int resourcesIndex)
        {
            ILONTuningCP lonNetworkTuningCP = new LONNetworkTuningCP();
            // Tuning CPs made here are always permanent, system and input, unlike
            // CreateLONNetworkCP.
            lonNetworkTuningCP.IsPermanent = true;
            lonNetworkTuningCP.IsSystemVariable = true;
            lonNetworkTuningCP.Direction = eDirection.Input;
            lonNetworkTuningCP.Type = type;
            lonNetworkTuningCP.ResourceIndex = resourcesIndex;

            return lonNetworkTuningCP;
        }

        /// <summary>
        /// Creates a new LON Tuning Configuration Properties : CP
        /// </summary>
        /// <param name="oLonCP"></param>
        /// <returns></returns>
        public ILONTuningCP CreateLONTuningCP(ILONNetworkCP oLonCP)
        {
            ILONTuningCP tcp = new LONNetworkTuningCP(oLonCP);

            return tcp;
        }

        /// <summary>
        /// Creates a new LON Network Variable NV.
        /// </summary>
        /// <param name="direct"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public ILONNetworkNV CreateLONNetworkNV(eDirection direct, IType type)
        {
            ILONNetworkNV lonNetworkNV = new LONNetworkNV();

            lonNetworkNV.Direction = direct;
            // Starts as non-permanent; pFirstMap copies the source item's flag over this
            // afterwards.
            lonNetworkNV.IsPermanent = false;
            lonNetworkNV.IsSystemVariable = false;
            lonNetworkNV.Type = type;

            return lonNetworkNV;
        }

        /// <summary>
        /// Creates a new LON Network Configuration Properties: CP
        /// </summary>
        /// <param name="eLonApp"></param>
        /// <param name="eLonScCP"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public ILONNetworkCP CreateLONNetworkCP(eLONApplicability eLonApp, eLONScopeCP eLonScCP, IType type)
        {
            ILONNetworkCP lonNetworkCP = new LONNetworkCP(eLonApp, eLonScCP);

            lonNetworkCP.Direction = eDirection.Input;
            lonNetworkCP.IsSystemVariable = false;
            // Configuration properties are always inputs and permanent.
            lonNetworkCP.IsPermanent = true;
            lonNetworkCP.Type = type;

            return lonNetworkCP;
        }

        /// <summary>
        /// Creates a new UCP Tuning Table.
        /// Call Build method to obtain string HTML representation.
        /// </summary>
        /// <param name="oLONProfile"></param>
        /// <returns></returns>
        public IUCPTsBuilder CreateUCPTsBuilder(ILONProfile oLONProfile, eMeasureSystem measureSystem)
        {
            IUCPTsBuilder ucpTsBuilder = new UCPTsBuilder(oLONProfile, measureSystem);

            return ucpTsBuilder;
        }

        /// <summary>
        /// Creates a Program ID by using the automatic constructor.
        /// </summary>
        /// <returns></returns>
        public ILONProgramID CreateProgramID()
        {
            ILONProgramID oLonProgID = new LONProgramID();

            return oLonProgID;
        }

        /// <summary>
        /// Creates a LON Profile Validator for checking data in LON Profile.
        /// </summary>
        /// <param name="oLONProfile"></param>
        /// <returns></returns>
        public ILONProfileValidator CreateProfileValidator(ILONProfile oLONProfile)
        {
            ILONProfileValidator oLONProfileVal = new LONProfileValidator(oLONProfile);

            return oLONProfileVal;
        }

        /// <summary>
        /// Creates a XIF Builder.
        /// The XIF is created after calling the Build method.
        /// </summary>
        /// <param name="oDBConns"></param>
        /// <param name="strXifTemplateFile"></param>
        /// <param name="strDeviceName"></param>
        /// <returns></returns>
        public IXifBuilder CreateXifBuilder(DBConnections oDBConns, string strXifTemplateFile, string strDeviceName)
        {
            IXifBuilder oXifBuilder = new XifBuilder(oDBConns, strXifTemplateFile, strDeviceName);

            return oXifBuilder;
        }

        #endregion

        #region Private


        /// <summary>
        /// Maps each application point onto the primary block: permanent items become CPs, the rest
        /// become NVs. Any item that makes the whole profile fail validation is removed again.
        /// </summary>
        private void pFirstMap(INetworkProfile networkProfile, ILONProfile profile, ILONProfileHelper lonProfHelp)
        {
            // Counts only NVs that take a member index, so mapped NVs are numbered 1, 2, 3 in
            // order of appearance.
            int memberIndexLonNV = 0;
            for (int i = 0; i < networkProfile.NetworkItems.Count; i++)
            {
                // The permanent flag alone decides the kind; a permanent item becomes a CP
                // whatever its type ID.
                if (networkProfile.NetworkItems[i].IsPermanent)
                {
                    // CP's definition :
                    ILONNetworkCP networkCP = this.CreateLONNetworkCP(eLONApplicability.strVariableApplicable, eLONScopeCP.modConfigProp, networkProfile.NetworkItems[i].Type);
                    networkCP.OnTheNetwork = true;
                    networkCP.IsSystemVariable = false;
                    networkCP.NetworkItem = networkProfile.NetworkItems[i];
                    networkCP.Name = lonProfHelp.CalculateLONNameUnique(networkCP);
                    networkCP.FunctionalBlock = profile.GetFunctionalBlockFromKey(PRIMARY_FUNCTIONAL_BLOCK); // We know for sure that the Primary FB is already created
                    // The index is the list count before the Add. For example, with 3 CPs already
                    // present the new CP gets index 3.
                    networkCP.LONIndex = profile.CPItems.Count;

                    // Added before validation because the validator checks the profile as it
                    // stands; on failure the CP is taken out again.
                    profile.CPItems.Add(networkCP);
                    // Validation that cancels if not valid
                    if (!this.CreateProfileValidator(profile).IsValid())
                    {
                        // The removed CP's index is free again, so the next CP added gets the same
                        // count-based index.
                        profile.CPItems.Remove(networkCP);
                    }
                }
                else // so is NV
                {
                    // Structures or strings having type ID > 255 are not mapped.
                    if (networkProfile.NetworkItems[i].Type.NumericID <= 255)
                    {
                        // NV's definition :
                        ILONNetworkNV networkNV = this.CreateLONNetworkNV(networkProfile.NetworkItems[i].Direction, networkProfile.NetworkItems[i].Type);
                        networkNV.OnTheNetwork = true;
                        networkNV.IsPermanent = networkProfile.NetworkItems[i].IsPermanent;
                        networkNV.IsSystemVariable = false;
                        networkNV.NetworkItem = networkProfile.NetworkItems[i];
                        networkNV.Name = lonProfHelp.CalculateLONNameUnique(networkNV);
                        networkNV.FunctionalBlock = profile.GetFunctionalBlockFromKey(PRIMARY_FUNCTIONAL_BLOCK); // We know for sure that the Primary FB is already created
                        // Taken from the count before the Add, like the CP index above.
                        networkNV.LONIndex = profile.NVItems.Count;
                        profile.NVItems.Add(networkNV);

                        // Self-doc is worked out after the Add, because it is computed against the
                        // profile.
                        if (lonProfHelp.HasMemberIndex(networkNV))
                        {
                            // The counter is not decremented if this NV is later removed, so the
                            // next NV skips that member number.
                            networkNV.MemberIndex = ++memberIndexLonNV;
                            networkNV.SelfDocumentation = lonProfHelp.CalculateNVSelfDoc(networkNV, profile);
                        }

                        // Validation that cancels if not valid
                        if (!this.CreateProfileValidator(profile).IsValid())
                        {
                            // Remove item because is not valid
                            profile.NVItems.Remove(networkNV);
                        }
                    }
                }
            }
        }

        #endregion
    }
}
