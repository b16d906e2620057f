/*
 * Runs one firmware download against one network device and reports the outcome as an
 * eFirmwareDownloadingResult. FirmwareDownload must run first in each use: it stores the device,
 * file path, boot-protected flag and both callbacks in fields, and sizes the progress step from
 * the file length. DownloadArea then reads those fields, asks FxFwDownloadDirector for a
 * downloader and runs it, turning a missing downloader or any thrown exception into a result
 * value.
 */
using System;

using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Firmware;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class FxFwDownloadHelper
    {
        #region ---- CONSTANTS

        private const int NUM_RETRIES = 150;
        private const int RETRY_TIMEOUT = 250;
        private const int DOWNLOAD_REQUEST_WAIT_TIME = 60000;    // 60 seconds
        private const int N15_WAIT_TIME = 30000;    // 30 seconds
        private const ushort RECNUM_BOARD_ID = 65534;
        private const int CUSTOMER_ID_STARTPOS = 8;
        #endregion

        #region ---- VARIABLES

        private string          _firmwareFile;
        private bool            _bootProtected;

        private bool            _TimerProtectionElapsed;

        private float           _ProgressQuote;
        private int             _InterBlockTimeOut;

        FxFwDownloadDelegatePercent _NotifyProgressBarUpdate;
        FxFwDownloadDelegateStatus _NotifyOperationStatus;

        IN2NetworkDevice _CurrentDevice;

        private bool            _bOperationRunning;

        private System.Threading.Timer _N15ProtectionTimer;

        #endregion

        #region ---- CONSTRUCTORS

        public FxFwDownloadHelper()
        {
            _bOperationRunning = true;
            // The inter-block timeout starts at 30 seconds, the N15 wait time.
            _InterBlockTimeOut = N15_WAIT_TIME;
        }

        #endregion

        #region ---- PUBLIC OPERATIONS

        public eFirmwareDownloadingResult FirmwareDownload(IN2NetworkDevice Device, string firmwareFile, bool bootProtected, FxFwDownloadDelegatePercent UpdateProgressBar, FxFwDownloadDelegateStatus UpdateOperationStatus)
        {
            this._CurrentDevice = Device;
            _firmwareFile = firmwareFile;             
            _bootProtected = bootProtected;

            eFirmwareDownloadingResult DownloadResult;

            //  Cónfigurar la barra de progreso y mostrar el primer estado
            //
            float fSize;
            System.IO.FileInfo Fi;
            // Progress per 16-byte block is 100 / (size / 16) percent: a 1600-byte file has 100
            // blocks, so each adds 1.0 percent, while a zero-length file makes the float division
            // give infinity.
            int NumChecksumsPerBlock = 16;

            // FileInfo.Length throws when the file does not exist, and this call sits outside
            // DownloadArea's try, so the caller gets that exception rather than a result value.
            Fi = new System.IO.FileInfo(_firmwareFile);
            fSize = Fi.Length;

            //  Para saber el número de bloques, dividimos el area de descarga
            //  en 16 Bytes que es el tamaño que maneja el delegado del progressbar.
            //  El resultado de la división la dividimos por 100 para obtener el porcentaje
            //  del tamaño del bloque (over 100%)
            _ProgressQuote = 100.0F / (fSize / NumChecksumsPerBlock);


            //  Initial status...
            _NotifyProgressBarUpdate                = UpdateProgressBar;
            _NotifyOperationStatus                  = UpdateOperationStatus;

            //  Realiza el proceso de descarga de un area
            DownloadResult = DownloadArea();

            return DownloadResult;
        }


        #endregion




        #region ---- PRIVATE METHODS

        private eFirmwareDownloadingResult DownloadArea()
        {
            bool bDisplayCal        = false;
            bool bRemoteEthernet    = false;

            try
            {   
                eFirmwareDownloadingResult returnedValue = eFirmwareDownloadingResult.DeviceHasNoReplied;

                // The director either returns a downloader, or returns null and reports through
                // the two out flags why none was built.
                IFxFwDownload downloader = FxFwDownloadDirector.CreateFwDownload(_NotifyProgressBarUpdate, _NotifyOperationStatus, _CurrentDevice, _firmwareFile, _bootProtected, out bDisplayCal, out bRemoteEthernet);

                if (downloader == null)
                {
                    // bDisplayCal is tested first, so it decides the result when both flags are
                    // set.
                    if (bDisplayCal)
                        returnedValue = eFirmwareDownloadingResult.KernelFileMissing;
                    else if (bRemoteEthernet)
                        returnedValue = eFirmwareDownloadingResult.DispCalMissing;
                    else
                        returnedValue = eFirmwareDownloadingResult.DeviceHasNotFwProcedure;
                }
                else
                {
                    downloader.Update(_CurrentDevice);

                    // Reaching this line means Update did not throw, which alone counts as
                    // success.
                    returnedValue = eFirmwareDownloadingResult.DownloadOperationOK;
                }

                return returnedValue;
            }
            catch (N2Exception N2_ex)
            {
                // A NACK-coded N2Exception means the device answered and refused; every other
                // N2Exception is treated as no reply.
                if (N2_ex.IS_NackCode)
                    return eFirmwareDownloadingResult.DeviceHasNacked;
                else
                    return eFirmwareDownloadingResult.DeviceHasNoReplied;
            }
            catch (Exception)
            {
                // Any other exception, including failures inside the director or the downloader,
                // also maps to DeviceHasNoReplied, and its message is dropped.
                return eFirmwareDownloadingResult.DeviceHasNoReplied;
            }
        }




        #endregion
    }
}
