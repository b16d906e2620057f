using System;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities.Tracer;
using System.ComponentModel;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	/// <summary>
	/// Classe permettant de récupérer la table P2P d'un controller FX
	/// </summary>
	internal class UploadP2PTableProcedure : UploadProcedure
	{
		#region [ Déclarations ]

		/// <summary>
		/// numero d'instance du controller DDC ayant trait a la table P2P
		/// </summary>
		protected const Int32 FILE_INSTANCE_P2P_TABLE = 1;

		/// <summary>
		/// numero d'instance du controller DDC ayant trait a la table de diagnostic P2P
		/// </summary>
		protected const Int32 FILE_INSTANCE_P2P_DIAGNOSTIC_TABLE = 2;

		/// <summary>
		/// Traces d'exécution
		/// </summary>
		protected string _procedureName = "DOWNLOADP2PTABLEPROCEDURE";
		
		#endregion

		#region [ constructor ]

		/// <summary>
		/// Constructor
		/// </summary>
		public UploadP2PTableProcedure(IObjectAccessService objectAccessService, IFileAccessService fileAccessService, IRemoteDeviceManagementService remoteDeviceService)
			: base(objectAccessService, fileAccessService, remoteDeviceService)
		{
		}

		#endregion

		#region IProcedure Members

		/// <summary>
		/// Procedure entry point
		/// </summary>
		public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
			// Cancel starts true so that a disconnected service or a pending cancellation is
			// reported to the worker as a cancelled run; it is cleared only once the upload may
			// proceed.
			bool returnValue = false;
			this._eDoWorkEventArgs = e;
			this._eDoWorkEventArgs.Cancel = true;
			this._worker = worker;

			P2PProcedureParams Parameters = null;
			if ( _remoteDeviceService.IsConnected == true && worker.CancellationPending == false )
			{
				//on peu procéder
				this._eDoWorkEventArgs.Cancel = false;
				// The argument must be a P2PProcedureParams or a subclass, otherwise this cast
				// throws inside DoWork.
				Parameters = (P2PProcedureParams)e.Argument;
				//on cherche l'engine
				JALBERIO.FXCommProBacNet.Engine.ObjectModel.IController controller = Parameters.Controller;
				JALBERIO.Utilities.DesignByContract.Check.Invariant(controller != null);

				// The main table is always uploaded first, from file instance 1; its result is
				// combined with the diagnostic upload result if that upload runs.
				returnValue = this._beginProcedure(System.Convert.ToInt32(FILE_INSTANCE_P2P_TABLE), controller, Parameters);

				// Pause between the two uploads so the controller can settle before the next
				// sequence starts.
				System.Threading.Thread.Sleep(kSleepTimeWaitForIdle);
				// The diagnostic table, file instance 2, is fetched only when the caller passed
				// the diagnostic parameter subtype.
				if (e.Argument is P2PDiagnosticParams)
				{
					Parameters = Parameters as P2PDiagnosticParams;
					returnValue = this._beginProcedure(System.Convert.ToInt32(FILE_INSTANCE_P2P_DIAGNOSTIC_TABLE), controller, Parameters) && returnValue;
				}
			}
			// Returns false and leaves Cancel true when nothing was attempted.
			return returnValue;
		}
		/// <summary>
		/// Cancel the current operation
		/// </summary>
		public override void Cancel()
		{
			this._eDoWorkEventArgs.Cancel = true;
			// Casts the argument but does nothing with it; a mismatched argument type would still
			// throw here.
			ControllerProcedureParams param = (ControllerProcedureParams)this._eDoWorkEventArgs.Argument;
		}

		#endregion

		#region Private
		/// <summary>
		/// uploader la table d'un contrôleur
		/// </summary>
		private bool _beginProcedure(int fileInstance, IController controller, P2PProcedureParams pars)
		{
			bool returnValue = false;
			if (controller != null && controller.NetworkStatus == NetworkStatus.Online)
			{
				// Builds the object identifier from object type 1023 and the file instance, so
				// each table gets its own identifier.
				Int32 p2pObjId = JALBERIO.FxCommProBACnet.Driver.BACnetUtility.MakeObjIdentifier(1023, System.Convert.ToInt32(fileInstance));
				// The negative step appears to reset the progress bar before the 20, 50 and 30
				// steps, which add up to 100.
				_updateProgressBar(-100, ProcedureProgressState.eUploading);
				_updateProgressBar(20, ProcedureProgressState.eUploading);
				// 1)Send begin seq upload request
				Int32 errorCode = this._sendStartUploadRequest(controller, p2pObjId);
				// UNDEF marks success here; any other code is an error returned by the device or
				// the protocol.
				if (errorCode != (Int32)BACnetUtility.kNoError)
				{
					LogTracer.WriteError("Error -> _sendStartUploadRequest " + errorCode);
					pars.ErrorCode = errorCode;
					// A failed start aborts at once, so no end request is sent for a sequence that
					// never began.
					return false;
				}
				_updateProgressBar(50, ProcedureProgressState.eUploading);
				returnValue = true;
				//2)Send continue seq upload request
				errorCode = this._performUpload(fileInstance,controller, p2pObjId, pars);
				// A failed transfer still falls through to the end request so that the sequence on
				// the device is closed.
				if (errorCode != (Int32)BACnetUtility.kNoError)
				{
					LogTracer.WriteError("Error -> _performUpload " + errorCode);
					pars.ErrorCode = errorCode;
					returnValue = false;
				}
				//3)Send end seq upload request
				errorCode = this._sendEndUploadRequest(controller, p2pObjId);
				if (errorCode != (Int32)BACnetUtility.kNoError)
				{
					LogTracer.WriteError("Error -> _sendEndDonwloadRequest " + errorCode);
					pars.ErrorCode = errorCode;
					returnValue = false;
				}

				// Progress is reported as OK and true is returned only when the transfer and the
				// end step succeeded; on failure pars.ErrorCode holds the error.
				if (returnValue)
				{
					_updateProgressBar(30, ProcedureProgressState.eUploadOK);
				}
			}
			else
			{
				returnValue = false;
			}
			return returnValue;
		}
		/// <summary>
		/// Fills TableStream for instance 1 and DiagnosticStream for any other instance; the caller
		/// must pass P2PDiagnosticParams for the second, or the cast yields null.
		/// </summary>
		protected virtual Int32 _performUpload(int fileInstance,IController controller, Int32 objIdP2P,P2PProcedureParams pars)
		{
			Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);
			Int32 errorCode = -1;
			byte[] p2pData = null;
			// On success p2pData holds the whole table, read in a single sequential call.
			errorCode = Services.FxJoBProtocol.PrivateTransfertWrapper.SequentialUpload(controller.DeviceId, objIdP2P, out p2pData);
			if (errorCode == (Int32)BACnetUtility.kNoError)
			{
				if (fileInstance == FILE_INSTANCE_P2P_TABLE)
				{
					pars.TableStream = p2pData;
				}
				else
				{
					(pars as P2PDiagnosticParams).DiagnosticStream = p2pData;
				}
			}
			if (errorCode != (Int32)BACnetUtility.kNoError)
			{
				LogTracer.WriteError("Error -> SequentialDownload " + errorCode);
				return errorCode;
			}
			// The idle wait happens only after a successful transfer.
			System.Threading.Thread.Sleep(kSleepTimeWaitForIdle);
			return errorCode;
		}

		#endregion
	}
}
