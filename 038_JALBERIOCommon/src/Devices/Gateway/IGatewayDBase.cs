using System.Collections.Generic;

namespace JALBERIO.Common.Devices.Gateway
{
    /// <summary>
    /// Gateway lookup tables for Sys91 modules, N2 commands and modes, SNVT mappings and attribute
    /// limits.
    /// </summary>
    public interface IGatewayDBase
    {
        /// <summary>
        /// Returns the Sys91 module address for the given module subtype and the attribute name
        /// </summary>
        /// <param name="strGwSubType"></param>
        /// <param name="strGwPointShortName"></param>
        /// <returns></returns>
        string GetSys91ModuleAddress(string strGwSubType, string strGwPointShortName);

        /// <summary>
        /// Returns the Sys91 module description
        /// </summary>
        /// <param name="strGwSubType"></param>
        /// <param name="strGwPointShortName"></param>
        /// <returns></returns>
        string GetSys91ModuleDescription(string strGwSubType, string strGwPointShortName);

        /// <summary>
        /// Returns the master device class string for given master device from the Master class database table
        /// </summary>
        /// <param name="strMasterDeviceID"></param>
        /// <param name="strMasterDeviceFwVer"></param>
        /// <returns></returns>
        string GetMasterDeviceClass(string strMasterDeviceID, string strMasterDeviceFwVer);

        /// <summary>
        /// Returns the default write command for the given N2 region, attribute and master device class
        /// </summary>
        /// <param name="strRegionID"></param>
        /// <param name="strAttributeNumber"></param>
        /// <param name="strMasterDeviceName"></param>
        /// <param name="strMasterDeviceFwVersion"></param>
        /// <returns></returns>
        string GetDefaultWriteCommand(string strRegionID, string strAttributeNumber,string strMasterDeviceName,string strMasterDeviceFwVersion);

        /// <summary>
        /// Returns a list of default commands for the given region, attribute and master device class
        /// </summary>
        /// <param name="strRegionID"></param>
        /// <param name="strAttributeNumber"></param>
        /// <returns></returns>
        IList<IN2CmdExtendedInfo> GetSupportedWriteCommands(string strRegionID, string strAttributeNumber);

        /// <summary>
        /// Returns the Sys91 analog channel kind for the given device subtype, module address and attribute short name
        /// </summary>
        /// <param name="strDeviceSubType"></param>
        /// <param name="strModuleAddress"></param>
        /// <param name="strAttribShortName"></param>
        /// <returns></returns>
        string GetSys91AttributeOffset(string strDeviceSubType, string strModuleAddress, string strAttribShortName);

        /// <summary>
        /// Checks if the attribute can be written in the Supervisor code, e.g. to change setpoints in the room sensor
        /// </summary>
        /// <param name="oGwAttribute"></param>
        /// <returns></returns>
        bool IsDisplayWritable(IGatewayDevAttribute oGwAttribute);

        /// <summary>
        /// Checks if the attribute is a disabled one according to the database
        /// </summary>
        /// <param name="oGwAttribute"></param>
        /// <returns></returns>
        bool IsAttributeDisabled(IGatewayDevAttribute oGwAttribute);

        /// <summary>
        /// Checks if the attribute support read on change in the underlying Gateway device
        /// </summary>
        /// <param name="oGwAttribute"></param>
        /// <returns></returns>
        bool IsCosReadingSupported(IGatewayDevAttribute oGwAttribute);

        /// <summary>
        /// Returns the default binding for the binding status ID
        /// </summary>
        /// <param name="strBindingID"></param>
        /// <returns></returns>
        IEnumerable<string> GetDefaultBindings(string strBindingID);

        /// <summary>
        /// Returns the SNVT type for the given mapping ID
        /// </summary>
        /// <param name="strMappingID"></param>
        /// <returns></returns>
        string GetSNVTType(string strMappingID);

        /// <summary>
        /// Returns the colon separated list of compatible SNVTs for the given mapping ID
        /// </summary>
        /// <param name="strMappingID"></param>
        /// <returns></returns>
        string GetSNVTCompatibleList(string strMappingID);

        /// <summary>
        /// Overload that takes the binding and derives region and attribute from it.
        /// </summary>
        IList<IN2CmdExtendedInfo> GetSupportedWriteCommands(IGatewayDevAttribBinding oBinding);

        #region GettersSetters

        /// <summary>
        /// Number of input attributes per Gateway device
        /// </summary>
        int InputLimit { get;}

        /// <summary>
        /// Number of output attributes per Gateway device
        /// </summary>
        int OutputLimit { get;}

        /// <summary>
        /// Number of input and output attributes per Gateway device
        /// </summary>
        int AttributeLimit { get;}

        /// <summary>
        /// Returns a custom N2 command identified by the given command ID
        /// </summary>
        /// <param name="strN2CmdID"></param>
        /// <returns></returns>
        IN2ProtocolCommand GetN2Command(string strN2CmdID);

        /// <summary>
        /// Returns the Novell-2 write mode identified by the given write mode ID
        /// </summary>
        /// <param name="strWriteModeID"></param>
        /// <returns></returns>
        IN2InOutMode GetN2WriteMode(string strWriteModeID);

        /// <summary>
        /// Returns the Novell-2 read mode identified by the given read mode ID
        /// </summary>
        /// <param name="strReadModeID"></param>
        /// <returns></returns>
        IN2InOutMode GetN2ReadMode(string strReadModeID);

        /// <summary>
        /// Returns the list of Novell-2 write modes
        /// </summary>
        /// <returns></returns>
        IEnumerable<IN2InOutMode> GetWriteModes();

        /// <summary>
        /// Returns the list of Novell-2 read modes
        /// </summary>
        /// <returns></returns>
        IEnumerable<IN2InOutMode> GetReadModes();

        #endregion
    }
}
