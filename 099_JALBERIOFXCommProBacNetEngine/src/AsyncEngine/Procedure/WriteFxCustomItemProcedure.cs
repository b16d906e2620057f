using System;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Tracer;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Services;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using System.ComponentModel;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	/// <summary>
	/// Writes one custom item's raw value to its controller through the private transfer protocol,
	/// addressed by the owning object and the item reference.
	/// </summary>
	internal class WriteFxCustomItemProcedure : IProcedure
	{
		#region [ Declarations ]
		/// <summary>
		/// Service d'access aux proprietes de l'objet
		/// </summary>
		protected IRemoteDeviceManagementService _remoteDeviceManagementService;

		/// <summary>
		/// Arguments passes au dowork du backgroundworker
		/// </summary>
		protected DoWorkEventArgs _eDoWorkEventArgs;

		/// <summary>
		/// Delegate which will be called
		/// </summary>
		public event OperationStatusHandler DataReceivedEvent;
		/// <summary>
		/// Delegate which will be called when the device is offline
		/// </summary>
		public event NetworkStatusHandler DeviceOfflineEvent;

		/// <summary>
		/// Traces d'exécution
		/// </summary>
		protected string _procedureName = "WRITEFXCUSTOMITEMPROCEDURE";

		#endregion

		#region [ constructor ]

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="remoteDeviceManagementService"></param>
		public WriteFxCustomItemProcedure(IRemoteDeviceManagementService remoteDeviceManagementService)
		{
			this._remoteDeviceManagementService = remoteDeviceManagementService;
		}

		#endregion

		#region IProcedure Members

		/// <summary>
		/// Procedure entry point
		/// </summary>
		public virtual bool Begin(BackgroundWorker worker,DoWorkEventArgs e)
		{
			bool returnValue = false;
			this._eDoWorkEventArgs = e;
			this._eDoWorkEventArgs.Cancel = true;
			// As with the other procedures, Cancel stays true unless the service is connected and
			// no cancellation is pending.
			if (_remoteDeviceManagementService.IsConnected == true && worker.CancellationPending == false)
			{
				//on peu procéder
				this._eDoWorkEventArgs.Cancel = false;
				// The write reuses the read parameter type; the argument must be a
				// ReadCustomItemProcedureParams.
				ReadCustomItemProcedureParams parameters = (ReadCustomItemProcedureParams)e.Argument;
				IFxCustomItem fxCustomItem = parameters.FxCustomItem;
				ICommProObject commProObj = parameters.FxCustomItem.Owner;
				//On cherche le controler
				IController controller = commProObj.Owner;
				Check.Invariant(controller != null);
				Check.Invariant(commProObj != null);
				if (commProObj != null && controller != null && controller.NetworkStatus == NetworkStatus.Online)
				{
					// A null raw buffer means the value could not be converted; nothing is sent
					// and the result is false.
					byte[] VM_DATA = Converter.ValueToRaw(fxCustomItem.IItem, true);
					if (VM_DATA != null)
					{
						Int32 codeError = Services.FxJoBProtocol.PrivateTransfertWrapper.WriteCpData(controller.DeviceId, commProObj.BACnetObjectIdentifier(), fxCustomItem.Reference, VM_DATA);
						//2) verifie code erreur
						returnValue = (codeError == (Int32)BACnetUtility.kNoError ? true : false);
						if (returnValue == false)
							LogTracer.WriteError("WriteFxCustomItemProcedure unable to WriteCpData obj" + commProObj.Name());
					}
					else
					{
						returnValue = false;
					}
					
				}
				else
				{
					returnValue = false;
				}
			}
			return returnValue;
		}

		/// <summary>
		/// Cancel the current operation
		/// </summary>
		public virtual void Cancel()
		{
			this._eDoWorkEventArgs.Cancel = true;
			// The cast has no effect except that it throws if the argument is of another type.
			ReadCustomItemProcedureParams param = (ReadCustomItemProcedureParams)this._eDoWorkEventArgs.Argument;
		}
		#endregion
	}
}
