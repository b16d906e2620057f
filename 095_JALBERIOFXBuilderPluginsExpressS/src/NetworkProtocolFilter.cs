/*
 * Checks a device/IOM pairing against each network protocol the application's profile uses, in the
 * order N2Open, LON, BACnet. For each protocol, a configuration obtained through FactoryRepository
 * first says whether the device supports the protocol at all. Only when it does are the profile's
 * item counts compared with that configuration's limits. Each breach is reported through
 * ExcludeDevice, and with stopAtFirstError the first one ends the check.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.FX.Common;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.Common.Network.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network.N2;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class NetworkProtocolFilter : AbstractDeviceFilter
    {
        /// <summary>
        /// Hands the application's network profile to _filterProtocol; only the protocols it uses
        /// are checked.
        /// </summary>
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            return _filterProtocol(oDevIOM, oApplication.NetworkProfile, stopAtFirstError);
        }


        
        private bool _filterProtocol(DeviceIOMCouple oDevIOM, INetworkProfile oNetworkProfile, bool stopAtFirstError)
        {
            bool result = true;
            // A protocol is checked only when all of its flag bits are set in UsedProtocolsFlag;
            // with none set, the pairing passes.
            if (((int)oNetworkProfile.UsedProtocolsFlag & (int)(eProtocolProfiles.N2Open)) == (int)(eProtocolProfiles.N2Open))
            {
                result = pCheckN2OpenProfile(oDevIOM, oNetworkProfile, stopAtFirstError);
                if (!result)
                {
                    if (stopAtFirstError)
                        return false;
                }
            }
            if (((int)oNetworkProfile.UsedProtocolsFlag & (int)(eProtocolProfiles.LON)) == (int)(eProtocolProfiles.LON))
            {
                result = pCheckLONProfile(oDevIOM, oNetworkProfile, stopAtFirstError);
                if (!result)
                {
                    if (stopAtFirstError)
                        return false;
                }
            }
            if (((int)oNetworkProfile.UsedProtocolsFlag & (int)(eProtocolProfiles.BACnet)) == (int)(eProtocolProfiles.BACnet))
            {
                result = pCheckBACnetProfile(oDevIOM, oNetworkProfile, stopAtFirstError);
                if (!result)
                {
                    if (stopAtFirstError)
                        return false;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns false when the device lacks BACnet, or when the application's BACnet objects of
        /// any type other than Device outnumber the configuration's limit for that type.
        /// </summary>
        private bool pCheckBACnetProfile(DeviceIOMCouple oDevIOM, INetworkProfile oNetworkProfile, bool stopAtFirstError)
        {
            string reason = "";
            bool result = true;
            IBACnetFactory oBACnetFactory = FactoryRepository.GetFactory<IBACnetFactory>();
            IBACnetConfig oBACnetCfg = oBACnetFactory.CreateBACnetConfig();
            if (!oBACnetCfg.IsDeviceSupported(oDevIOM.FxDevice))
            {
                result = false;
                reason = "BACnet not supported by device ";
                ExcludeDevice(oDevIOM,reason);
                // When the device lacks BACnet, no object limits are checked.
                if (stopAtFirstError)
                    return false;
            }
            else
            {
                // Called with the device name before GetObjectLimit is used below.
                oBACnetCfg.BuildObjectsLimit(oDevIOM.FxDevice.Name);

                JALBERIO.FX.Profiles.BACnet.Interfaces.IBACnetProfile oBACnetProfile = oNetworkProfile.GetProtocolProfile(eProtocolProfiles.BACnet) as JALBERIO.FX.Profiles.BACnet.Interfaces.IBACnetProfile;
                // Counts the profile's objects per type: types A, A, B give 2 for A and 1 for B.
                Dictionary<eBACnetObjectTypes, Int32> appBACnetObjectsCount = new Dictionary<eBACnetObjectTypes, Int32>();
                foreach (IFXBACnetObject oObj in oBACnetProfile.FXBACnetObjs)
                {
                    if (appBACnetObjectsCount.ContainsKey(oObj.Type))
                    {
                        appBACnetObjectsCount[oObj.Type] = appBACnetObjectsCount[oObj.Type] + 1;
                    }
                    else
                    {
                        appBACnetObjectsCount.Add(oObj.Type, 1);
                    }
                }
                foreach (eBACnetObjectTypes objTypes in appBACnetObjectsCount.Keys)
                {
                    int appCount = appBACnetObjectsCount[objTypes];
                    int maxObjCount = oBACnetCfg.GetObjectLimit((int)objTypes);
                    // Device objects are counted but never compared with a limit.
                    if (objTypes != eBACnetObjectTypes.Device)
                    {
                        // The limit is inclusive: 5 objects against a limit of 5 pass, while 6
                        // fail and are reported with both numbers.
                        if (appCount > maxObjCount)
                        {
                            result = false;
                            ExcludeDevice(oDevIOM,objTypes + " BACnet object limit exceeded:", appCount, maxObjCount);
                            if (stopAtFirstError)
                                return false;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Checks LON support, then compares the profile's CP item count with GetMaxNumCPS and its
        /// NV item count with GetMaxNumNVS, both inclusive. Without stopAtFirstError, both counts
        /// are reported when both exceed.
        /// </summary>
        private bool pCheckLONProfile(DeviceIOMCouple oDevIOM, INetworkProfile oNetworkProfile, bool stopAtFirstError)
        {
            string reason = "";
            int numConMsg = 0;
            int maxConMsg = 0;
            bool result = true;
            ILONFactory oLonFactory = FactoryRepository.GetFactory<ILONFactory>();
            ILONConfig oLonCfg = oLonFactory.CreateLonConfig();
            // Without LON support, the CP and NV limits are not checked.
            if (!oLonCfg.IsDeviceSupported(oDevIOM.FxDevice))
            {
                result = false;
                reason = "LON not supported by device ";
                ExcludeDevice(oDevIOM,reason);
                if (stopAtFirstError)
                    return false;
            }
            else
            {
                ILONProfile oLonProfile = oNetworkProfile.GetProtocolProfile(eProtocolProfiles.LON) as ILONProfile;
                // numConMsg and maxConMsg are reused for the NV check below.
                numConMsg = oLonProfile.CPItems.Count;
                maxConMsg = oLonCfg.GetMaxNumCPS(oDevIOM.FxDevice);
                if (numConMsg > maxConMsg)
                {
                    result = false;
                    reason = "LON CP limit exceeded:";
                    ExcludeDevice(oDevIOM, reason, numConMsg, maxConMsg);
                    if (stopAtFirstError)
                        return false;
                }
                numConMsg = oLonProfile.NVItems.Count;
                maxConMsg = oLonCfg.GetMaxNumNVS(oDevIOM.FxDevice);
                if (numConMsg > maxConMsg)
                {
                    result = false;
                    reason = "LON NV limit exceeded :";
                    ExcludeDevice(oDevIOM, reason, numConMsg, maxConMsg);
                    if (stopAtFirstError)
                        return false;
                }
            }
            return result;
        }

        /// <summary>
        /// Checks N2Open support, then the points of each region against that region's limit for
        /// this device, and finally COS support when the profile uses COS.
        /// </summary>
        private bool pCheckN2OpenProfile(DeviceIOMCouple oDevIOM, INetworkProfile oNetworkProfile, bool stopAtFirstError)
        {
            string reason = "";
            int numConMsg = 0;
            int maxConMsg = 0;
            bool result = true;
            IN2Factory oN2Factory = FactoryRepository.GetFactory<IN2Factory>();
            IN2Configuration oN2Cfg = oN2Factory.CreateN2Configuration();
            if (!oN2Cfg.IsDeviceSupported(oDevIOM.FxDevice))
            {
                result = false;
                reason = "N2Open not supported by device ";
                ExcludeDevice(oDevIOM,reason);
                if (stopAtFirstError)
                    return false;
            }
            else
            {
                IN2FXProfile oN2Profile = oNetworkProfile.GetProtocolProfile(eProtocolProfiles.N2Open) as IN2FXProfile;
                // Every region is checked: regions of 30 and 50 points against limits of 40 each
                // exclude only for the second, naming that region in the reason.
                foreach (IN2Region region in oN2Profile.Regions)
                {
                    numConMsg = region.NumberOfPoints;
                    maxConMsg = oN2Cfg.GetMaxNumOfPointsInRegion(region, oDevIOM.FxDevice);
                    if (numConMsg > maxConMsg)
                    {
                        result = false;
                        reason = "Point limits in region " + region.Name + " exceeded:";
                        ExcludeDevice(oDevIOM, reason, numConMsg, maxConMsg);
                        if (stopAtFirstError)
                            return false;
                    }
                }
                // COS support matters only when the profile enables COS.
                if(oN2Profile.UsingCOS)
                {
                    if(!oN2Cfg.IsCosSupported(oDevIOM.FxDevice))
                    {
                        result = false;
                        reason="COS Not Supported. ";
                        ExcludeDevice(oDevIOM, reason);
                        if(stopAtFirstError)
                            return false;
                    }
                }
            }
            return result;
        }
    }
}
