using System.Collections.Generic;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.BACnet.Core;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers
{
    /// <summary>
    /// Implements Thrid party class. extends controller class
    /// </summary>
    class ThirdPartyController : Controller
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="deviceId">BACnet device Instance Number</param>
        /// <param name="mac">MAC address of the controller</param>
        /// <param name="nAddr">BACnet NetWork number/ Device Id</param>
        public ThirdPartyController(int deviceId, int mac, int nAddr, Dictionary<ProcedureType, IProcedure> procMap)
            : base(deviceId, mac, nAddr, procMap)
        {
            // Properties flagged as FX-specific are hidden on devices that are not FX.
            foreach (BACnetProperty p in DeviceObject().Properties)
            {
                if (p.GenericQualifiers.IsFx)
                {
                    p.CommissioningQualifiers.IsVisible = false;
                }
            }
            // For example, MAC 5 gives the name "Device (5)". This replaces the plain MAC name set
            // by the base constructor.
            Name = "Device" + " (" + MacAddress.ToString() + ")";
        }
    }

    /// <summary>
    /// Slave controller object.
    /// </summary>
    class ThirdPartySlaveController : ThirdPartyController, ISlaveController
    {
        IDirectAddressParameter _directAddressPars;

        /// <summary>
        /// Constructot
        /// </summary>
        /// <param name="deviceId">BACnet device Instance Number</param>
        /// <param name="mac">MAC or Device Id of the controller</param>
        /// <param name="nAddr">BACnet Network number</param>
        /// <param name="directAddressPars">parameters needed for direct communication</param>
        public ThirdPartySlaveController(int deviceId, int mac, int nAddr, IDirectAddressParameter directAddressPars, Dictionary<ProcedureType, IProcedure> procMap)
            : base(deviceId, mac, nAddr, procMap)
        {
            // Stored only for callers of DirectAddressPars. A null value is passed through
            // unchecked.
            _directAddressPars = directAddressPars;
            Name = "Device" + " (" + MacAddress.ToString() + ")";
        }

        /// <summary>
        /// to obtain direct communications parameters
        /// </summary>
        public IDirectAddressParameter DirectAddressPars
        {
            get { return _directAddressPars; }
        }
    }
}
