/*
 * Contracts for a controller found on the network. IController carries identity (device id, MAC
 * address, network number), a settable name, online status, its device object and object
 * repository, and a capability list that can grow at runtime. IFxController adds the family,
 * customer and application ids and an FX status word. ISlaveController adds its direct address
 * parameters.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    //------------------------------
    public interface IController
    //------------------------------
    {
        event NetworkStatusHandler NetworkStatusChangedEvent;
        bool IsFx();
        int DeviceId { get; }
        int MacAddress { get; }
        int NetworkNumber { get; }
        //--------------
        string Name { get; set; }
        //--------
        bool IsProfileExplored { get; }
        bool IsOperational();
        NetworkStatus NetworkStatus { get; }
        FxDevice DeviceObject();
        Controllers.IObjectRepository Objects();
 
        List<eControllerCapability> SupportedCapability { get; }
        /// <summary>
        /// Takes one eControllerCapability. SupportedCapability is exposed as a List, not a
        /// read-only view.
        /// </summary>
        void AddRuntimeCapability(eControllerCapability capability);

        bool IsP2PInfoAvailable { get; }
    }

    //------------------------------
    public interface IFxController : IController
    //------------------------------
    {
        #region Properties
        /// <summary>
        /// FamilyID is a property, while CustomerID, ApplicationID and FXStatus are methods.
        /// </summary>
        ushort FamilyID { get; }

        ushort CustomerID();
        uint ApplicationID();

        ushort FXStatus();

        #endregion

      
    }

    //------------------------------
    public interface ISlaveController : IController
    //------------------------------
    {
        JALBERIO.FxCommProBACnet.Driver.BACnetServices.IDirectAddressParameter DirectAddressPars { get; }
    }
}
