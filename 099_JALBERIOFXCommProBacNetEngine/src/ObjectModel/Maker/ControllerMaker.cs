/*
 * Builds controller objects for the engine, each with its own dictionary of procedures keyed by
 * ProcedureType and wired to services fetched from the single driver given at construction. FX
 * controllers get seven procedures: ping, profile exploration, and application, firmware and
 * point-to-point table transfers. Third-party and third-party slave controllers get only profile
 * exploration and ping. Every call creates fresh procedure instances, so no two controllers share
 * a procedure object. The methods are virtual, so a subclass can change which procedures or
 * capabilities a controller receives.
 */
using JALBERIO.CommPro.VMA;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker
{
    internal class ControllerMaker
    {
        /// <summary>
        /// Driver whose GetService supplies every service the procedures are built on; it is fixed
        /// at construction and used by all three factory methods.
        /// </summary>
        private IBACnetDriver _IDriver;
        public ControllerMaker(IBACnetDriver IDriver)
        {
            this._IDriver = IDriver;
        }

        /// <summary>
        /// Returns an FxController carrying the family id and seven procedures; each key is added
        /// exactly once, since Dictionary.Add would throw on a repeated ProcedureType.
        /// </summary>
        public virtual IFxController makeFxController(int deviceId, int mac, int nAdd, ushort familyID)
        {
            // ************** Procedures for FX Controlers **************

            System.Collections.Generic.Dictionary<ProcedureType, IProcedure> lProcedures = new System.Collections.Generic.Dictionary<ProcedureType, IProcedure>();

            // The as cast yields null instead of throwing when the driver's service does not
            // implement the requested interface, so a mismatch only shows up inside the procedure.
            IProcedure lProcedure = new PingDeviceProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService);
            lProcedures.Add(ProcedureType.PingDevice, lProcedure);

            // Profile exploration for FX devices also takes the remote device management service,
            // unlike the ExploreProfileProcedure used for third-party devices.
            lProcedure = new ExploreFxProfileProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService);
            lProcedures.Add(ProcedureType.ProfileExplore, lProcedure);

            // This and the following transfer procedures (application, firmware and point-to-point
            // table, in both directions) all take the same three services: object access, file
            // access and remote device management.
            lProcedure = new DownloadApplicationProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.FileAccess) as IFileAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService);
            lProcedures.Add(ProcedureType.ApplicationDownload, lProcedure);

            lProcedure = new UploadApplicationProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.FileAccess) as IFileAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService);
            lProcedures.Add(ProcedureType.ApplicationUpload, lProcedure);

            lProcedure = new DownloadFirmwareProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.FileAccess) as IFileAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService);
            lProcedures.Add(ProcedureType.FirmwareDownload, lProcedure);


            lProcedure = new DownloadP2PTableProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.FileAccess) as IFileAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService);
            lProcedures.Add(ProcedureType.P2PTableDownload, lProcedure);


            lProcedure = new UploadP2PTableProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.FileAccess) as IFileAccessService,
                                                        this._IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService);
            lProcedures.Add(ProcedureType.P2PTableUpload, lProcedure);


            // The addressing arguments are passed through unchanged; this method does not check
            // deviceId, mac, nAdd or familyID.
            IFxController lFxWorker = new FxController(deviceId, mac, nAdd, familyID, lProcedures);

            return lFxWorker;

        }

        /// <summary>
        /// Third-party devices get only ProfileExplore and PingDevice, so the returned controller's
        /// dictionary holds no other ProcedureType.
        /// </summary>
        public virtual IController make3rdPartyController(int deviceId, int mac, int nAdd)
        {
            // ************** Procedures for third party Controllers **************

            System.Collections.Generic.Dictionary<ProcedureType, IProcedure> lProcedures = new System.Collections.Generic.Dictionary<ProcedureType, IProcedure>();

            IProcedure lProcedure = new ExploreProfileProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService);
            lProcedures.Add(ProcedureType.ProfileExplore, lProcedure);

            lProcedure = new PingDeviceProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService);
            lProcedures.Add(ProcedureType.PingDevice, lProcedure);

            ThirdPartyController lThirdPartyController = new ThirdPartyController(deviceId, mac, nAdd, lProcedures);

            // These runtime capabilities are added after construction; the slave variant below
            // adds none.
            lThirdPartyController.AddRuntimeCapability(eControllerCapability.REINITIALIZE);
            lThirdPartyController.AddRuntimeCapability(eControllerCapability.TIME_SYNC);

            return lThirdPartyController;
        }

        /// <summary>
        /// Mac and network come from directAddressPars rather than from separate arguments, so a
        /// null directAddressPars throws NullReferenceException before any controller exists; the
        /// same object is also passed whole to the controller.
        /// </summary>
        public virtual IController make3rdPartySlaveController(int deviceId, IDirectAddressParameter directAddressPars)
        {
            // ************** Procedures for third party slave Controllers **************

            System.Collections.Generic.Dictionary<ProcedureType, IProcedure> lProcedures = new System.Collections.Generic.Dictionary<ProcedureType, IProcedure>();

            IProcedure lProcedure = new ExploreProfileProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService);
            lProcedures.Add(ProcedureType.ProfileExplore, lProcedure);

            lProcedure = new PingDeviceProcedure(this._IDriver.GetService(ServiceTypeEnum.objectAccess) as IObjectAccessService);
            lProcedures.Add(ProcedureType.PingDevice, lProcedure);
            ThirdPartySlaveController lThirdPartySlave = new ThirdPartySlaveController(deviceId, directAddressPars.Mac, directAddressPars.Network, directAddressPars, lProcedures);


            return lThirdPartySlave;
        }

    }
}
