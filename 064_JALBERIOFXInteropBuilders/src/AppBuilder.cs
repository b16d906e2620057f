/*
 * Converts a profile and a device list, given through the JalberioDBFaces interfaces, into an FX
 * Application, which is returned as object. Build chooses the unit system and stores a
 * TypeBuilderEx for the SNVT file in a static field. It creates one ItemsDictionary that both
 * AppProfileBuilder and DevProfileBuilder read from. It then builds a DeviceApplication for each
 * device from a definition looked up by device name and firmware version. When limits are not
 * checked, BuildDevAppLogic copies the device's object tree into that DeviceApplication through
 * the recursive AddMacro and AddAppObject. AddAppObject reads the static type builder, so it
 * depends on Build having set it first.
 */
using JalberioDBFaces;
using JALBERIO.FX.Applications;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Utilities;

using JALBERIO.FX.UI.AppPointPlugIn;
using JALBERIO.FX.Devices;

namespace JALBERIO.FX.Interop.Builders
{
    using Application = JALBERIO.FX.Applications.Application;
    using Device = JALBERIO.FX.Devices.Device;
    using Output = JALBERIO.FX.Objects.Output;
    using DBConnections = JALBERIO.Common.DBConnections;

    public class AppBuilder
    {
        /// <summary>
        /// Static and replaced on every Build call, so any Build calls that overlap share whichever
        /// instance was stored last.
        /// </summary>
        static TypeBuilderEx m_oTypeBuilder = null;

        /// <summary>
        /// A null oVbProfile skips the network profile. A null oVbDevices gives an Application with
        /// a null name and no device applications.
        /// </summary>
        public static object Build(JalberioDBFaces.IProfile oVbProfile, JalberioDBFaces.IDevices oVbDevices, string strUnitSystem, string strFXBuilderRootDir, bool bCheckLimits)
        {
            string sProgName = null;
            MeasureSystem oUnitSystem = MeasureSystem.SI;

            // The comparison is exact and case-sensitive, so any other value, including null or
            // "us", selects SI.
            if (strUnitSystem == "US")
                oUnitSystem = MeasureSystem.US;

            DBConnections sDBConn = new DBConnections(strFXBuilderRootDir);
            m_oTypeBuilder = TypeBuilderEx.GetInstance(sDBConn.SNVTFile);

            // The program name is taken from the first device, when a device list is given.
            if (oVbDevices != null)
                foreach (IDevice oDevice in oVbDevices)
                {
                    sProgName = oDevice.Configuration.Name;
                    break;
                }

            // sProgName stays null when the device list is null or empty.
            Application oApplication = new Application(sProgName);

            // One shared dictionary lets the application profile and every device profile resolve
            // the same key to the same item object.
            ItemsDictionary oItemsDictionary = new ItemsDictionary(oVbProfile, oVbDevices, m_oTypeBuilder, oUnitSystem, bCheckLimits);

            if (oVbProfile != null)
            {
                oApplication.LoadProfile(AppProfileBuilder.Build(oVbProfile, oItemsDictionary));
            }

            if (oVbDevices != null)
            {
                foreach (IDevice oDevice in oVbDevices)
                {
                    string sDevName = oDevice.Name;
                    string sFWVer = oDevice.FwVersion;
                    // The device definition is looked up by device name and firmware version under
                    // the devices path from the root directory.
                    Device oFxDevice = AppPointPlugInSvr.GetDevice(sDevName, sFWVer, sDBConn.DevicesPath);
                    DeviceApplication oDeviceApp = new DeviceApplication(oFxDevice);

                    oDeviceApp.SetName(oDevice.Configuration.Name);
                    oDeviceApp.SetKey(oDevice.GlobalKey);
                    oDeviceApp.LoadProfile(DevProfileBuilder.Build(oDevice, oItemsDictionary));

                    // Process Device Logic if we're not checking limits (eg. it's the AppPoint plug-in which doesn't need the logic.)
                    if (!bCheckLimits)
                    {
                        BuildDevAppLogic(oDevice, oDeviceApp);
                    }

                    oApplication.DeviceApplications.Add(oDeviceApp);
                }
            }

            return oApplication;
        }

        /// <summary>
        /// Takes the first entry of the configuration's AppObjects as the root and casts it to
        /// IMacro. Each child of that macro goes to AddMacro or AddAppObject. The device's
        /// AppObjects collection is created only when the first child arrives, so a root with no
        /// children leaves it unset.
        /// </summary>
        static void BuildDevAppLogic(IDevice oVbDevice, DeviceApplication oDeviceApp)
        {
            IMacro oVbMacro = null;
            foreach (IAppObject oVbAppObject in oVbDevice.Configuration.AppObjects)
            {
                oVbMacro = (IMacro)oVbAppObject;
                break;
            }

            foreach (IAppObject oVbAppObject in oVbMacro.AppObjects)
            {
                if (oDeviceApp.AppObjects == null)
                    oDeviceApp.LoadObjects(new AppObjects());

                if (oVbAppObject is IMacro)
                {
                    AddMacro((IMacro)oVbAppObject, (AppObjects)oDeviceApp.AppObjects);
                }
                else
                {
                    AddAppObject(oVbAppObject, (AppObjects)oDeviceApp.AppObjects);
                }
            }
        }

        /// <summary>
        /// Builds a MacroObject named and keyed from the source, and fills it depth-first by
        /// recursing into nested macros. It is added to its parent only after its own children are
        /// filled. A macro with no children is still added, with its AppObjects left unset.
        /// </summary>
        static void AddMacro(IMacro oVbMacro, AppObjects oAppObjects)
        {
            IAppObject VbMD = (IAppObject)oVbMacro;
            MacroObject MdObj = new MacroObject(VbMD.UserName, VbMD.UserName);
            MdObj.Key = VbMD.ExtendedKey;

            if (oVbMacro.AppObjects != null)
            {
                foreach (IAppObject oVbAppObj in oVbMacro.AppObjects)
                {
                    if (MdObj.AppObjects == null)
                        MdObj.LoadObjects(new AppObjects());

                    if (oVbAppObj is IMacro)
                    {
                        AddMacro((IMacro)oVbAppObj, (AppObjects)MdObj.AppObjects);
                    }
                    else
                    {
                        AddAppObject(oVbAppObj, (AppObjects)MdObj.AppObjects);
                    }
                }
            }

            oAppObjects.Add(MdObj);
        }

        /// <summary>
        /// Hidden objects are dropped entirely, so neither they nor their outputs appear in the
        /// parent collection.
        /// </summary>
        static void AddAppObject(IAppObject oVbAppObj, AppObjects oAppObjects)
        {
            Outputs oOps = null;

            if (!oVbAppObj.IsHidden)
            {
                NativeObject oAppObj = new NativeObject(oVbAppObj.UniqueIDString, oVbAppObj.Description, "swID", oVbAppObj.Category, 0);

                oAppObj.UserName = oVbAppObj.UserName;

                // This Key will be used for SetPoint.
                oAppObj.Key = oVbAppObj.ExtendedKey;

                if (oVbAppObj.Outputs != null)
                {
                    oOps = new Outputs();
                    foreach (IOutput oOutput in oVbAppObj.Outputs)
                    {
                        // The output's value type is built from its SNVT type ID by the type
                        // builder that Build stored.
                        Output oOp = new Output(oOutput.Name, m_oTypeBuilder.Build(oOutput.SNVTType.ID), true);

                        // This Key will be used for SetPoint
                        oOp.Key = oOutput.ExtendedKey;
                        oOp.Displayable = oOutput.IsDisplayable;

                        oOps.Add(oOp);
                    }
                }

                // attach the output profile to the app object.
                // this is needed for SetPoint for Non-overridable output
                ObjectProfile objectProfile = new ObjectProfile(null, oOps, null);
                // When the object has no Outputs collection, oOps is still null here, and the
                // profile is attached with null outputs.
                oAppObj.AttachProfile(objectProfile);

                oAppObjects.Add(oAppObj);
            }
        }
    }
}
