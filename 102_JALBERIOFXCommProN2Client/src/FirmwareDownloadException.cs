using JALBERIO.FXCommProN2.Client.Firmware;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// This class is for the FirmwareDownloadException
    /// </summary>
    public class FirmwareDownloadException : ProcedureException
    {
        // Construction ***********************************************************
        private eFirmwareDownloadCheckFailure _check;

        /// <summary>
        /// Constructor for the FirmwareDownloadException
        /// </summary>
        /// <param name="check"></param>
        public FirmwareDownloadException(eFirmwareDownloadCheckFailure check)
            : base("Application Download Exception.")
        {
            //Save off the FirmwareDownloadCheckFailure value in the member variable
            _check = check;
        }
        /// <summary>
        /// Carries a caller-supplied message instead of the fixed text; the check failure is still
        /// recorded so handlers can branch on it.
        /// </summary>
        public FirmwareDownloadException(eFirmwareDownloadCheckFailure check, string message)
            : base(message)
        {
            _check = check;
        }


        // Properties **************************************************************

        /// <summary>
        /// Access for FirmwareDownloadCheckFailure
        /// </summary>
        public eFirmwareDownloadCheckFailure CheckFailure
        {
            // Reports the failure kind given at construction; it never changes afterwards.
            get { return _check; }
        }
    }
}
