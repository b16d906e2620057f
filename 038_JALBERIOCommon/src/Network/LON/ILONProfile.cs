using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// LON settings of a device; it is synchronized from the application and can be cloned.
    /// </summary>
    public interface ILONProfile : ISynchronizableProtocolProfile<IApplication>, ICloneable
    {
        string DeviceLocation {get; set;}

        string DeviceSelfDoc {get; set;}

        string CPUserFile{get; set;}

        ILONProgramID ProgramID {get; set;}

        ILONFunctionalBlockList FunctionalBlocks {get;}

        IList<ILONNetworkNV> NVItems {get;}

        IList<ILONNetworkCP> CPItems {get;}
        
        // define if there is min send time
        // used only by common device plugin
        bool HasMinSendTime {get;set;}

        /// <summary>
        /// The limits that the profile is validated against.
        /// </summary>
        ILONDeviceCaps DeviceCapabilities
        { get; set; }

        eLONPluginMode PluginMode
        { get; set;}

        // The methods exposed in the interface
        
        // Method to obtain a Functional Block by its name
        ILONFunctionalBlock GetFunctionalBlockFromName (string name);

        // Method to obtain a Functional Block by its key
        ILONFunctionalBlock GetFunctionalBlockFromKey (long key);
    }
}
