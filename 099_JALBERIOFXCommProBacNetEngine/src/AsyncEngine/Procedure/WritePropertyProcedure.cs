using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Tracer;
using System.ComponentModel;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using System.Runtime.Remoting.Channels;
using JALBERIO.BACnet;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	/// <summary>
	/// Classe permettant d'écrire une propriété simple
	/// </summary>
	public class WritePropertyProcedure : IProcedure
	{
		#region [ Declarations ]
		/// <summary>
		/// Service d'access aux proprietes de l'objet
		/// </summary>
		protected IObjectAccessService _objectAccessService;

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
		protected string _procedureName = "WRITEPROPERTYPROCEDURE";
		
		#endregion

		#region [ constructor ]

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="objectAccessService"></param>
		public WritePropertyProcedure(IObjectAccessService objectAccessService)
		{
			this._objectAccessService = objectAccessService;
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
			if (_objectAccessService.IsConnected == true && worker.CancellationPending == false)
			{
				// The cast sits outside the try, so a wrong argument type escapes to the worker
				// instead of being logged.
				WritePropertyProcedureParams parameters = (WritePropertyProcedureParams)e.Argument;
				try
				{
					//on peu procéder
					this._eDoWorkEventArgs.Cancel = false;
					
					//On cherche l'objet commpro qui détient la propriété
					ICommProObject commProObj = parameters.Object;
					
					//On cherche le controleur lié à l'objet
					IController controller = parameters.Object.Owner;
					// The owner is read through parameters.Object before the null checks, so a
					// missing object throws first and is caught below.
					Check.Invariant(controller != null);
					Check.Invariant(commProObj != null);

					//On crée une BACnetProperty à partir du CommProObject à mettre à jour
					BACnetProperty prop = CommProUtility.FindBACnetPropertyById(parameters.PropertyId, commProObj.Properties);
					Check.Invariant(prop != null);

					//Construction de l'argument avec les bonnes valeurs
					IPropertyData writeArgument = new PropertyData(commProObj.BACnetObjectIdentifier(), parameters.PropertyId);
					writeArgument.Value = parameters.NewValue;
					writeArgument.Priority = parameters.Priority;
					writeArgument.Relinquish = parameters.Relinquish;
					//Exécution de l'écriture sur le réseau
					Int32 errorCode = WritePropertySingle.WriteProperty(_objectAccessService, controller, writeArgument);

					//Affectation du code résultat
					if (errorCode == -118)
					{
						//Si erreur d'écriture (access denied : on met void)
						parameters.WriteResult(writeArgument.ErrorCode);
					}
					else
					{
						parameters.WriteResult(errorCode);
					}

					//On met la valeur résultat à null, pour simuler le BBMD ...
					writeArgument.Value = null;
					
					// The read-back result is ignored: the procedure returns true even if the
					// reread fails.
					this._readAfterWrite(commProObj, parameters);

					//Envoie d'un évènement indiquant la fin du 3steps write
					if (DataReceivedEvent != null)
					{
						DataReceivedEvent(this, new OperationEventArgs(ProcedureType.ReadExplore));
					}
					returnValue = true;
				}
				catch (Exception)
				{
					// This message dereferences parameters.Object.Owner again and would throw if
					// either of them was the cause.
					LogTracer.WriteMessage("Error :  " + this._procedureName + " --- device " + parameters.Object.Owner.DeviceId + " propId " + parameters.PropertyId + " new value " + parameters.NewValue);
					returnValue = false;
				}
			}
			return returnValue;
		}

		public virtual void Cancel()
		{
			this._eDoWorkEventArgs.Cancel = true;
			LogTracer.WriteWarning("WritePropertyProcedure");
		}

		#endregion

		#region Private

		/// <summary>
		/// Faire un read après un write (pour simuler le BBMD)
		/// </summary>
		private Int32 _readAfterWrite(ICommProObject commProObj,WritePropertyProcedureParams pars)
		{
			// Returns UNDEF on success, or the code of the first read that failed.
			Int32 returnValue = -1;
			//Request the new value to the network device
			IPropertyData readParams = new PropertyData(commProObj.BACnetObjectIdentifier(), pars.PropertyId);
			returnValue = ReadPropertySingle.ReadProperty(this._objectAccessService, commProObj.Owner, ref readParams);
			if (returnValue == (Int32)BACnetUtility.kNoError)
			{
				BACnetProperty prop = CommProUtility.FindBACnetPropertyById(pars.PropertyId, commProObj.Properties);
				// Assumes the property exists in the list; the caller checked it with an invariant
				// before the write.
				prop.Value = readParams.Value;
				pars.ValueAfterWrite = readParams.Value;

				//spécific for Limits Force Override Timers
				if (commProObj.Type() == eBACnetObjectTypes.AO
					|| commProObj.Type() == eBACnetObjectTypes.AV
					|| commProObj.Type() == eBACnetObjectTypes.MSV
					|| commProObj.Type() == eBACnetObjectTypes.BV)
				{
					if (commProObj[eBACnetPropertyIdentifier.PriorityArray].CommissioningQualifiers.IsSupported &&
						commProObj.Owner.IsFx())
					{
						// readParams is reused: its value is cleared and its property id switched
						// to the priority array.
						readParams.Value = String.Empty;
						readParams.PropertyId = commProObj[eBACnetPropertyIdentifier.PriorityArray].BACnetPropertyIdentifier;
						List<IPropertyData> read_params = new List<IPropertyData>();
						read_params.Add(readParams);
						returnValue = this._objectAccessService.ReadPropertyMultiple(commProObj.Owner.DeviceId, ref read_params);
						if (returnValue == (Int32)BACnetUtility.kNoError)
						{
							commProObj.SetData(readParams.PropertyId, readParams.Value);
						}
					}
				}
			}
			return returnValue;
			
		}

		#endregion
	}
}
