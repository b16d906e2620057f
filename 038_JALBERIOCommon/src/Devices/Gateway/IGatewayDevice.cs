using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Devices.Gateway
{
    /// <summary>
    /// Interface defining a Gateway Device
    /// </summary>
    public interface IGatewayDevice : ILocalBusDevice, ICloneable
    {
        /// <summary>
        /// Returns the Gateway type, e.g. Sys91, N1, N2, ...
        /// </summary>
        eGwDeviceType GatewayType { get;}

        /// <summary>
        /// Returns Gateway sub type, e.g. ARCNET, LON, FTM10, RS232, ...
        /// </summary>
        string GatewaySubType { get;}

        /// <summary>
        /// Returns the list of gateway points
        /// </summary>
        IList<IGatewayDevPoint> Points { get;}

        /// <summary>
        /// Master device class string
        /// </summary>
        string MasterDeviceClass { get;}

        /// <summary>
        /// Returns the list of gateway objects
        /// </summary>
        IList<JALBERIO.Common.Objects.IGwObject> GatewayObjects { get; set;}

        /// <summary>
        /// Copies the content of the given gateway device into the current one
        /// </summary>
        /// <param name="oGatewayDevice"></param>
        void CopyFrom(IGatewayDevice oGatewayDevice);

        /// <summary>
        /// Returns the gateway object for the given object ID
        /// </summary>
        /// <param name="nGwObjectID"></param>
        /// <returns></returns>
        JALBERIO.Common.Objects.IGwObject GetGwObjectFromID(int nGwObjectID);

        /// <summary>
        /// Creates the list of gateway objects and initializes them with the gateway points
        /// </summary>
        /// <returns></returns>
        IList<JALBERIO.Common.Objects.IGwObject> CreateGatewayObjects();

        /// <summary>
        /// Returns the Gateway device database instance that is linked to the given device
        /// </summary>
        IGatewayDBase DataBase { get;}
    }
}
