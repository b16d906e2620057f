using System;
using System.ComponentModel;

using Engine = JALBERIO.FXCommProBacNet.Engine;
using ObjectModel = JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using Services = JALBERIO.FXCommProBacNet.Engine.Services;

using Utilities = JALBERIO.Utilities;
using DesignByContract = JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	    #region DownloadP2PTableProcedure
    /// <summary>
    /// This procedure will be used to download a single file into a controller.
    /// This procedure will use sequential writing and will handle long traffic
    /// of information to the controller.
    /// </summary>
    internal class DownloadP2PTableProcedure : DownloadProcedure
    {
        #region protected members
        /// <summary>
        /// Used with logging and tracing
        /// </summary>
        protected string _procedureName = "DOWNLOADP2PTABLEPROCEDURE";
        #endregion

        #region constructor

        /// <summary>
        /// This Ctr return a new instance of the Download P2P procedure
        /// </summary>
        /// <param name="objectAccessService">Service used to read and write properties</param>
        /// <param name="fileAccessService">Service used to access files</param>
        /// <param name="remoteDeviceService">Service used to discover the network</param>
		public DownloadP2PTableProcedure( IObjectAccessService objectAccessService, IFileAccessService fileAccessService, IRemoteDeviceManagementService remoteDeviceService )
			: base( objectAccessService, fileAccessService, remoteDeviceService )
		{
        }
        #endregion constructor

        #region public methods

        /// <summary>
        /// This method executes all instructions that perform the P2P download.
        /// </summary>
        /// <returns>
        /// True meaning that all instructions were executed correctly false the opposite
        /// </returns>
        public override bool Begin( System.ComponentModel.BackgroundWorker worker, DoWorkEventArgs e )
        {
            bool result = false;

            _eDoWorkEventArgs = e;
            // Cancel starts out true and is cleared only when the device service is connected and
            // no cancellation is pending, so an early exit reads as cancelled.
            _eDoWorkEventArgs.Cancel = true;
            _worker = worker;
            try
            {
                if (_remoteDeviceService.IsConnected && !worker.CancellationPending)
                {
                    _eDoWorkEventArgs.Cancel = false;

                    // The worker argument must be a P2PProcedureParams; any other type throws
                    // here, the catch logs it and the method returns false.
                    P2PProcedureParams downloadParameters = (P2PProcedureParams)e.Argument;
                    ObjectModel.IController controller = downloadParameters.Controller;
                    DesignByContract.Check.Invariant(controller != null);
                    if (controller != null && controller.NetworkStatus == NetworkStatus.Online)
                    {
                        
                        // One object identifier is built here and used for the start, chunked
                        // write and end requests, so all three address the same transfer.
                        int instance1 = BACnetUtility.MakeObjIdentifier(1023, 1);
                        //The first command is to request a Start download
                        int errorCode = _sendStartDonwloadRequest(controller,instance1);
                        if (errorCode != 0)
                        {
                            JALBERIO.Utilities.Tracer.LogTracer.WriteError("Error -> _sendStartDonwloadRequest " + errorCode);
                            downloadParameters.ErrorCode = errorCode;
                            return false;
                        }

                        // The chunked write begins only after the controller reports idle; a
                        // nonzero code ends the procedure without closing the transfer.
                        errorCode = _waitForIdleStatus(controller);
                        LogTracer.WriteMessage("_waitForIdleStatus code:" + errorCode);
                        if (errorCode != 0)
                        {
                            return false;
                        }
                            
                        
                        // The second command is to send all information
                        errorCode = _performDownload(controller,instance1,downloadParameters.TableStream);
                        // A failed chunk write does not return early, so the end-download request
                        // below is still sent to close the transfer.
                        if (errorCode != 0)
                        {
                            JALBERIO.Utilities.Tracer.LogTracer.WriteError("Error -> _sendEndDonwloadRequest "+errorCode);
                            downloadParameters.ErrorCode = errorCode;
                            result = false;
                        }
                        
                        // The third command is to send end download
                        errorCode = _sendEndDonwloadRequest(controller,instance1);
                        if (errorCode != 0)
                        {
                            JALBERIO.Utilities.Tracer.LogTracer.WriteError("Error -> _sendEndDonwloadRequest " + errorCode);
                            downloadParameters.ErrorCode = errorCode;
                            result = false;
                        }

                        string strPassword = string.Empty;

                        // The controller must reach idle again before the cold restart; if it does
                        // not, the method returns false and no restart is sent.
                        errorCode = _waitForIdleStatus(controller);
                        LogTracer.WriteMessage("_waitForIdleStatus code:" + errorCode);
                        if (errorCode != 0)
                        {
                            return false;
                        }
                        // The cold start is sent with an empty password.
                        _remoteDeviceService.ReinitializeDevice(controller.DeviceId, ReinitializeType.Cold, strPassword);

                        // A failed write or end request above left its code in the parameters, so
                        // the download is reported as failed even though the restart was sent.
                        result = (downloadParameters.ErrorCode == 0);
                    }
                    else
                    {
                        result = false;
                    }
                }
            }
            catch (System.Exception ex)
            {
                Utilities.Tracer.LogTracer.WriteException(" DownloadP2PTableProcedure -> BEGIN ", ex);
                result = false;
            }
            return result;
        }

        /// <summary>
        /// This method will be used to stop this procedure
        /// </summary>
        public override void Cancel()
        {
            // Only the flag on the event arguments is set; this method sends nothing to the
            // controller.
            _eDoWorkEventArgs.Cancel = true;
            
             ControllerProcedureParams downloadParameters =(ControllerProcedureParams) _eDoWorkEventArgs.Argument;
           
        }
        
        #endregion public methods

        #region protected methods 
        
        /// <summary>
        /// Method that send the complete P2P table into the controller
        /// </summary>
        /// <param name="controller">controller instance</param>
        /// <param name="objIdP2P">Object identifier of the P2P file</param>
        /// <param name="byteStream">Byte stream of the P2P table</param>
        /// <returns>
        /// 0 if all thing is correct otherwise any error code
        /// </returns>
        protected virtual int _performDownload(Engine.ObjectModel.IController controller, int objIdP2P, byte[] byteStream)
        {
            DesignByContract.Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);
            
           
            int errorCode = -1;
            // Chunk size in bytes. A 1000-byte table gives two full 400-byte writes and a final
            // 200-byte write.
            int maxWriteSize = 400;
            // Integer division counts only the full chunks; the remainder is handled below.
            int numberOfWriting = byteStream.Length / maxWriteSize;

            int bytesToTransmit = byteStream.Length % maxWriteSize;
            
            if (bytesToTransmit != 0)
            {
                // One extra write carries the leftover bytes, so 1000 bytes take 3 writes in all.
                numberOfWriting += 1; // the 'number of transmission + 1'
            }
            
            
            
            int offsetForTransmission = 0;
            
            int currentOffset = 0;


            // Integer division happens before the float conversion, so 3 writes give 33 per step
            // and the bar totals 99. An empty stream makes numberOfWriting zero, and this line
            // throws DivideByZeroException.
            float increment = 100 / numberOfWriting;

            for (int i = 0; i < numberOfWriting; i++)
            {
                if (i == (numberOfWriting - 1) && (bytesToTransmit != 0))
                {
                    // Only the last pass shrinks the chunk to the remainder; when the length is an
                    // exact multiple of 400, every chunk stays full size.
                    maxWriteSize = bytesToTransmit;
                }
                // we are going to create the byte for the message
                byte[] singleWrite = new byte[maxWriteSize];

                // we are going to copy all stream into the byte to be sent
                Array.Copy(byteStream, offsetForTransmission, singleWrite, 0, maxWriteSize);

                Console.WriteLine("Writing.....record " + i + " Data: " + singleWrite + " Offset " + offsetForTransmission);


                    currentOffset = offsetForTransmission;
                    
                // The offset tells the controller where this chunk lies in the table, so chunks
                // must go in ascending order with no gaps.
                errorCode = PrivateTransfertWrapper.SequentialDownload( controller.DeviceId, objIdP2P , currentOffset , singleWrite);
                // Progress moves forward before the error check, so a failed chunk still counts
                // one step.
                _updateProgressBar( increment, ProcedureProgressState.eDownloading );
                if (errorCode != 0)
                {
                    JALBERIO.Utilities.Tracer.LogTracer.WriteError("Error -> SequentialDownload " + errorCode);
                    return errorCode;
                }

                // Waits after every chunk, the last one included, before the next write starts.
                System.Threading.Thread.Sleep(kSleepTimeWaitForIdle);
               
                // we are going to increment the offset by the size that was sent
                offsetForTransmission += maxWriteSize;
            }
         


            // Holds the last chunk's result, which is 0 here; it stays -1 only when no write ran.
            return errorCode;
        }
        #endregion

    }
    #endregion // DownloadP2PTableProcedure



}
