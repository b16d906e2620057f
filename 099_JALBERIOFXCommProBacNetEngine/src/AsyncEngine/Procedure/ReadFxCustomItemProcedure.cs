/*
 * Reads one custom item of an object from its controller on a background worker and stores the
 * result in the item. Begin takes a ReadCustomItemProcedureParams from the worker argument and
 * walks from the item to its owning object and then to that object's controller. It fetches raw
 * bytes through PrivateTransfertWrapper.ReadCpData and hands them to Converter.RawToValue. Cancel
 * reuses the DoWorkEventArgs saved by Begin, so Begin must run first.
 */
using System;
using System.ComponentModel;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;

using JALBERIO.BACnet.Core;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class ReadFxCustomItemProcedure : IProcedure
    {
        protected IRemoteDeviceManagementService _remoteDeviceManagementService;
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected string _procedureName = "READFXCUSTOMITEMPROCEDURE";

        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;
        
        public ReadFxCustomItemProcedure(IRemoteDeviceManagementService remoteDeviceManagementService)
        {
            _remoteDeviceManagementService = remoteDeviceManagementService;
        }

        /// <summary>
        /// Returns true only when the controller is online and the read produced bytes. A lost
        /// connection, a pending cancellation, an offline controller or a null byte array all give
        /// false.
        /// </summary>
        public virtual bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool bExplored = false;
            _eDoWorkEventArgs = e;
            // Cancel stays true, marking the work as not done, unless the service is connected and
            // no cancellation is pending.
            _eDoWorkEventArgs.Cancel = true;

            if (_remoteDeviceManagementService.IsConnected && 
                !(worker.CancellationPending))
            {
                _eDoWorkEventArgs.Cancel = false;

                ReadCustomItemProcedureParams prms = (ReadCustomItemProcedureParams)e.Argument;
                IFxCustomItem fxCustomItem = prms.FxCustomItem;

                ICommProObject commProObj = prms.FxCustomItem.Owner;
                IController icontroller = commProObj.Owner;

                Check.Invariant(icontroller != null);
                Check.Invariant(commProObj != null);

                if (commProObj != null && 
                    icontroller != null &&
                    icontroller.NetworkStatus == NetworkStatus.Online)
                {
                    byte[] value = null;
                    // The read is addressed by the controller's DeviceId, the object's BACnet
                    // identifier and the item's Reference; value stays null when nothing comes
                    // back.
                    PrivateTransfertWrapper.ReadCpData(icontroller.DeviceId,
                        commProObj.BACnetObjectIdentifier(), fxCustomItem.Reference, out value);

                    if (value != null)
                    {
                        JALBERIO.Common.Items.Converter.RawToValue(fxCustomItem.IItem, value, true);
                        bExplored = true;
                    }
                    else
                        bExplored = false;
                }
                else
                    bExplored = false;
            }

            return bExplored;
        }

        public virtual void Cancel()
        {
            // Reads the parameters back from the saved event args to log which object's read was
            // cancelled.
            _eDoWorkEventArgs.Cancel = true;
            ReadCustomItemProcedureParams prms = (ReadCustomItemProcedureParams)_eDoWorkEventArgs.Argument;
            LogTracer.WriteWarning(_procedureName + "::Cancel obj " + prms.FxCustomItem.Owner.Name());

        }
    }
}
