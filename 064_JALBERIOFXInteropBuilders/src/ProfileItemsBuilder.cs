/*
 * Reports every item of a built Application to the plug-in's IProfileItems list. The order is
 * network NVs, then network CPs, both tagged "NETWORK_ITEM". Then, for each device application,
 * come its volatile items and then its permanent items, tagged "DEVICE_ITEM". Each entry carries a
 * key, a name, the tag, and the numeric type ID as text. It also carries an override flag, a
 * hard-set value string and a type-override string from AppPointPlugInSvr. oFxApp must be an
 * Application, such as the one AppBuilder.Build returns.
 */
using System;

namespace JALBERIO.FX.Interop.Builders
{
    public class ProfileItemsBuilder
    {
        public static void Build(object oFxApp, UI.AppPointPlugIn.IProfileItems oProfileItems)
        {
            string sObjType = string.Empty;
            string sValueTypeId = string.Empty;
            string sHardSetValue = string.Empty;
            bool bIsOverride = false;
            string sValueType = null;

            // network items - NVs and CPs.
            sObjType = "NETWORK_ITEM";

            FX.Applications.Application oApp = (FX.Applications.Application) oFxApp;

            foreach (FX.Profiles.NetworkNV oNetworkNV in oApp.NetworkProfile.NVs)
            {
                sValueTypeId = oNetworkNV.Type.NumericID.ToString();
                sValueType = UI.AppPointPlugIn.AppPointPlugInSvr.GetInstance().TypeOverrideToString(oNetworkNV);

                // Network NVs are always reported with the override flag false and an empty value.
                oProfileItems.Add(oNetworkNV.PointKey, oNetworkNV.Name, sObjType, sValueTypeId, false, "", sValueType);
            }

            foreach (FX.Profiles.NetworkCP oNetworkCP in oApp.NetworkProfile.CPs)
            {
                sValueTypeId = oNetworkCP.Type.NumericID.ToString();
                sHardSetValue = oNetworkCP.Value.ToString();
                sValueType = UI.AppPointPlugIn.AppPointPlugInSvr.GetInstance().TypeOverrideToString(oNetworkCP);

                // Network CPs are always reported with the override flag true and their current
                // value as text.
                oProfileItems.Add(oNetworkCP.PointKey, oNetworkCP.Name, sObjType, sValueTypeId, true, sHardSetValue, sValueType);
            }

            // device items - NVs and CPs.
            sObjType = "DEVICE_ITEM";
            foreach (FX.Applications.DeviceApplication oDeviceApp in oApp.DeviceApplications)
            {
                foreach (FX.Profiles.DeviceItem oDeviceItem in oDeviceApp.Profile.VolatilesItems)
                {
                    sValueTypeId = oDeviceItem.Type.NumericID.ToString();
                    sValueType = UI.AppPointPlugIn.AppPointPlugInSvr.GetInstance().TypeOverrideToString(oDeviceItem);

                    // Device items are keyed by their StructItem Key, whereas network items use
                    // PointKey.
                    oProfileItems.Add(((JALBERIO.Common.Items.StructItem)oDeviceItem).Key, oDeviceItem.Name, sObjType, sValueTypeId, false, "", sValueType);
                }

                foreach (FX.Profiles.DeviceItem oDeviceItem in oDeviceApp.Profile.PermanentItems)
                {
                    sValueType = UI.AppPointPlugIn.AppPointPlugInSvr.GetInstance().TypeOverrideToString(oDeviceItem);
                    sValueTypeId = oDeviceItem.Type.NumericID.ToString();
                    // A permanent item with a Source is reported with an empty value and the flag
                    // false. One without a Source is cast to DeviceCP, and its own value is
                    // reported with the flag true.
                    if (oDeviceItem.Source != null)
                    {
                        sHardSetValue = "";
                        bIsOverride = false;
                    }
                    else
                    {
                        sHardSetValue = ((FX.Profiles.DeviceCP)oDeviceItem).Value.ToString();
                        bIsOverride = true;
                    }

                    oProfileItems.Add(((JALBERIO.Common.Items.StructItem)oDeviceItem).Key, oDeviceItem.Name, sObjType, sValueTypeId, bIsOverride, sHardSetValue, sValueType);
                }
            }
        }
    }
}
