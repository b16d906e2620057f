using System;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Collections.Generic;
using System.Net.Sockets;
using JALBERIO.BACnet.Core;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.Common.Utilities;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;
using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.CommPro;
using JALBERIO.CommPro.VMA;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;
using System.Security.Permissions;
namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers
{
    /// <summary>
    /// Implements all the extra capabilities of a FX controller.
    /// </summary>
    public class FxController : Controller,IFxController
    {
        #region Date Member 
        private ushort _familyID;
        #endregion
        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="deviceId">BACnet device Instance Number </param>
        /// <param name="mac">MAC or Device Id of the controller </param>
        /// <param name="nAddr">BACnet Network number</param>
        /// <param name="familyID">Family ID of the controller</param>
        public FxController(int deviceId, int mac, int nAddr, ushort familyID, Dictionary<ProcedureType, IProcedure> procMap)
            : base(deviceId, mac, nAddr, procMap)
        {
            // The family ID is looked up by its uppercase hex string with no prefix, for example
            // 0x1A2 gives "1A2".
            string hexfamID = familyID.ToString("X");
			DeviceInfosDBManager devInfoMgr = DeviceInfosDBManager.Instance();

			// Check with the FamilyID whether the controller support Download_Application Software.
			bool isSupported = false;
			isSupported = devInfoMgr.IsCapabilitySupported(hexfamID, eControllerCapability.DOWNLOAD_APPLICATION.ToString());
			if (isSupported)
			{
				_supportedCapability.Add(eControllerCapability.DOWNLOAD_APPLICATION);
			}

			// Check with the FamilyID whether the controller support Upload_Application Software.
			isSupported = devInfoMgr.IsCapabilitySupported(hexfamID, eControllerCapability.UPLOAD_APPLICATION.ToString());
			if (isSupported)
			{
				_supportedCapability.Add(eControllerCapability.UPLOAD_APPLICATION);
			}

			// Check with the FamilyID whether the controller support Firmware Download.
			isSupported = devInfoMgr.IsCapabilitySupported(hexfamID, eControllerCapability.DOWNLOAD_FIRMWARE.ToString());
			if (isSupported)
			{
				_supportedCapability.Add(eControllerCapability.DOWNLOAD_FIRMWARE);
			}

			// Check with the FamilyID whether the controller support Peer to Peer Communication.
			isSupported = devInfoMgr.IsCapabilitySupported(hexfamID, eControllerCapability.P2P.ToString()); ;
			if (isSupported)
			{
				_supportedCapability.Add(eControllerCapability.P2P);
			}

			// Adding Re-initilize and Time_sync functionality
			_supportedCapability.Add(eControllerCapability.REINITIALIZE);
			_supportedCapability.Add(eControllerCapability.TIME_SYNC);
	
	
			_isFx = true;	
			_familyID = familyID;	
			try
			{
				// Only XPathException falls back to "Unknow". The suffix below is added either
				// way, for example "Unknow (7)".
				Name = DeviceInfosDBManager.Instance().GetControllerName(hexfamID);
			}
			catch (XPathException)
			{
				Name = "Unknow";
			}
			Name = Name + " (" + MacAddress.ToString() + ")";
		}

        #endregion

        #region Public Functions
        /// <summary>
        /// Obtains familyId of the controller.
        /// </summary>
        public ushort FamilyID
        {
            get { return _familyID; }
        }

        /// <summary>
        /// get customer ID of the FX controller
        /// </summary>
        /// <returns>Customer ID</returns>
        public ushort CustomerID()
        {
            ushort customerID = 0;
            try
            {
                // MANUFACTURE_ID is parsed as hex. A value that cannot be parsed, or is above
                // FFFF, gives 0, so 0 also stands for unknown.
                customerID = Convert.ToUInt16(this.DeviceObject()[eBACnetPropertyIdentifier.CustomerID].Value, 16);
            }
            catch (FormatException)
            {
                customerID = 0;
            }
            catch (OverflowException)
            {
                customerID = 0;
            }
            return customerID;
        }

        /// <summary>
        /// get Application Id of the FX controller
        /// </summary>
        /// <returns>Application ID</returns>
        public uint ApplicationID()
        {
            uint applicationId = 0;
            try
            {
                // Unlike the other IDs, APPLICATION_ID is parsed as decimal. Bad or oversized
                // values give 0.
                applicationId = Convert.ToUInt32(this.DeviceObject()[eBACnetPropertyIdentifier.ApplicationID].Value);
            }
            catch (FormatException)
            {
                applicationId = 0;
            }
            catch (OverflowException)
            {
                applicationId = 0;
            }
            return applicationId;
        }

        /// <summary>
        /// get FX status of the FX controller
        /// </summary>
        /// <returns>FX STATUS</returns>
        public ushort FXStatus()
        {
            ushort fxStatus = 0;
            // When the device is in a failure state this returns 0 without reading. Otherwise bad
            // hex is not caught here and throws.
            if (!this.DeviceObject().FailureState)
            {
                fxStatus = Convert.ToUInt16(this.DeviceObject()[eBACnetPropertyIdentifier.FXStatus].Value, 16);
            }
            return fxStatus;
        }
        #endregion
    }
}
