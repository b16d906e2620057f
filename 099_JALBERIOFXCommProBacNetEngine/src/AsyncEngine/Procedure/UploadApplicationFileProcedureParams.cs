/*
 * Carries the inputs and outcome of an application upload: the controller from the base class, the
 * target file name, and an error code that starts as eSuccess. The upload procedure changes the
 * error code when synchronization or saving the synchronized file fails.
 */
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;

using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;

using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.Application;

using JALBERIO.FXCommProBACnetApp.Client.Application;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class UploadApplicationFileProcedureParams : ControllerProcedureParams
    {
        private string _fileName;
        private UploadApplicationReport _errorCode;

        public UploadApplicationFileProcedureParams(IController c):base(c)
        {
            _errorCode = UploadApplicationReport.eSuccess;
        }

        /// <summary>
        /// Path of the APD output; the upload replaces its last four characters with .txt for the
        /// raw MA copy.
        /// </summary>
        public string FileName
        {
            get { return _fileName; }

            set { _fileName = value; }
        }

        public UploadApplicationReport ErrorCode
        {
            set { _errorCode = value; }
            get { return _errorCode; }
        }
    }
}
