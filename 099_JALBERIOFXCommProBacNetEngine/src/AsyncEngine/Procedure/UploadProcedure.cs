/*
 * Base class for upload procedures. It holds the object-access, file-access and remote-device
 * services and wraps the private-transfer start and end calls around a file upload. Derived
 * classes such as UploadApplicationProcedure call the start request, perform their own reads, then
 * call the end request; both calls can be overridden.
 */
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.Utilities.Tracer;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.FXCommProBacNet.Engine.Services;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    abstract class UploadProcedure : ProgressReportProcedure
    {
        #region Constants

        protected const int kSleepTimeWaitForIdle = 500;

        #endregion Constants

        #region Constructors
        public UploadProcedure(IObjectAccessService objectAccessService, IFileAccessService fileAccessService, IRemoteDeviceManagementService remoteDeviceService)
        {
            _objectAccessService = objectAccessService;

            _fileAccessService = fileAccessService;

            _remoteDeviceService = remoteDeviceService;
        }

        #endregion Constructors

        #region Protected Members

        virtual protected int _sendStartUploadRequest(IController controller, int objId)
        {
            // Requires an online controller, and reports the starting progress state before the
            // request is sent.
            Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);

            int errorCode = -1;

            int _result = 0;

            _updateProgressBar(ProcedureProgressState.eUploadStarting);

            _result = PrivateTransfertWrapper.StartFileUpload(controller.DeviceId, objId);

            // A positive wrapper result maps to -1, while zero or a negative result counts as
            // kNoError, so callers see only these two values.
            errorCode = _result > 0 ? -1 : BACnetUtility.kNoError;

            LogTracer.WriteMessage("_sendStartUploadRequest");

            return errorCode;
        }



        virtual protected int _sendEndUploadRequest(IController controller, int objId)
        {
            int errorCode = -1;

            int _result = 0;

            // Reports eUploadOK before the end request is sent, so that state appears even if the
            // end request then fails.
            _updateProgressBar(ProcedureProgressState.eUploadOK);

            _result = PrivateTransfertWrapper.EndFileUpload(controller.DeviceId, objId);

            // Uses the same mapping as the start request: only a positive wrapper result becomes
            // -1.
            errorCode = _result > 0 ? -1 : BACnetUtility.kNoError;

            LogTracer.WriteMessage("_sendEndUploadRequest");

            return errorCode;
        }

        #endregion Protected Members

        #region Protected data members

        protected IObjectAccessService _objectAccessService;

        protected IFileAccessService _fileAccessService;

        protected IRemoteDeviceManagementService _remoteDeviceService;

        #endregion Private data members
    }
}
