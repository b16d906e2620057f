/*
 * Downloads a firmware file to a controller over BACnet as a background-worker procedure, then
 * restarts the controller to activate it. Begin takes the parameters from the DoWork argument,
 * sizes records from the device's maximum APDU length and widens the private-transfer timeout and
 * retry count. It then runs _downloadStream, which builds the FX header and drives
 * _performDownload, and restores the old timeout settings. Afterwards the device is reinitialized,
 * and on success or cancellation Begin waits, with no upper bound, until the device answers before
 * reading back its status.
 */
using System;
using System.Linq;
using System.Text;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using System.ComponentModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.BACnet.Core;
using System.Data;
using JALBERIO.CommPro.Device.Motorola;
using System.Threading;
using JALBERIO.Utilities.Tracer;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities;
using JALBERIO.FXCommProBacNet.Engine.Core;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
   internal class DownloadFirmwareProcedure : DownloadProcedure
   {
      /// <summary>
      /// Bytes per AtomicWriteFile record; Begin must set it before _downloadStream runs, and
      /// _performDownload requires it to be positive.
      /// </summary>
      private int _recordLen;

      /// <summary>
      /// Percent added per written record; _downloadStream sets it and _performDownload reads it.
      /// </summary>
      private float _progressStep;

      protected FileProcedureParams _params;

      public DownloadFirmwareProcedure(IObjectAccessService objectAccessService, IFileAccessService fileAccessService, IRemoteDeviceManagementService remoteDeviceService)
         : base(objectAccessService, fileAccessService, remoteDeviceService)
      {
      }

      public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
      {
         bool retCode = base.Begin(worker, e);         

         ProgressValue = 0.0f;

         // Begin throws an invalid cast here unless the worker was started with
         // FileProcedureParams as its argument.
         _params = (FileProcedureParams)e.Argument;

         // If either service is disconnected or a cancel is already pending, Begin returns
         // base.Begin's result unchanged.
         if (_objectAccessService.IsConnected && _fileAccessService.IsConnected && (!worker.CancellationPending))
         {
            try
            {
               _eDoWorkEventArgs.Cancel = false;

               // Controller
               IController controller = _params.Controller;

               _removeControllerProfile(controller);

               // For example, a MaxAPDULength of 480 gives records of 400 bytes.
               int maxMessageSize = Convert.ToInt32(_params.Controller.DeviceObject()[eBACnetPropertyIdentifier.MaxAPDULength].Value);
               _recordLen = maxMessageSize - 80; //FX Data Header length



               int erroCode = 0;
               // These defaults are restored if reading the current settings throws before they
               // are overwritten.
               int oldTimeout = 25;
               int oldNumberOfRetry = 3;

               try
               {
                   oldTimeout = PrivateTransfertWrapper.GetCurrentTimeout();
                   oldNumberOfRetry = PrivateTransfertWrapper.GetCurrentNumberOfRetry();

                   // Long timeouts are kept for the whole download, because the controller answers
                   // slowly while its flash is being erased and written.
                   PrivateTransfertWrapper.SetSpecialTimeoutForDownloadProcedure(60, 10);

                  erroCode = _downloadStream(controller);
               }
               catch (Exception)
               {
                   erroCode = -1001;
                   // Restore the previous timeout/retry number
                   PrivateTransfertWrapper.SetSpecialTimeoutForDownloadProcedure(oldTimeout, oldNumberOfRetry);
               }
               finally
               {
                   // Restore the previous timeout/retry number
                   PrivateTransfertWrapper.SetSpecialTimeoutForDownloadProcedure(oldTimeout, oldNumberOfRetry);
               }

               // The code 0 means success and -1 means a cancel was seen during the download; only
               // these wait for the controller to come back.
               if ((erroCode >= -1) && (erroCode <= 0))
               {
                  string emptyPassword = string.Empty;
                  _remoteDeviceService.ReinitializeDevice(controller.DeviceId, ReinitializeType.Activate_Changes, emptyPassword);
                  // Blocks the worker thread to give the controller time to restart before it is
                  // polled.
                  System.Threading.Thread.Sleep(15000);

                  _completeDownloadNoTimeOut(controller);                  

                  retCode = (erroCode == 0);

                  // Is an Error ?
                  if ((erroCode != 0) && (!this._worker.CancellationPending))
                  {
                     _updateProgressBar(ProcedureProgressState.eError);
                  }

                  if (retCode)
                  {
                     _params.ErrorCode = 0;
                  }
                  else
                  {
                     _params.ErrorCode = -1001;
                  }
               }
               else
               {
                  // Any other failure code still reinitializes the device but does not wait for it
                  // or refresh its status.
                  string password = string.Empty;
                  _remoteDeviceService.ReinitializeDevice(controller.DeviceId, ReinitializeType.Activate_Changes, password);
                  _params.ErrorCode = -1001;
                  retCode = false;
               }                              

               LogTracer.WriteMessage("END FW Download!!! code:");
            }
            catch(Exception ex)
            {
               LogTracer.WriteException("DownloadFirmwareProcedure", ex);
               retCode = false;
               string password = string.Empty;

               _params.ErrorCode = -1001;
               _remoteDeviceService.ReinitializeDevice(_params.Controller.DeviceId, ReinitializeType.Activate_Changes, password);

               _updateProgressBar(ProcedureProgressState.eError);
            }
         }

         return retCode;
      }

      /// <summary>
      /// Only sets the flag on the DoWork arguments; the download loops check the worker's
      /// CancellationPending instead, so they don't see this call.
      /// </summary>
      public override void Cancel()
      {
         _eDoWorkEventArgs.Cancel = true;
      }

      /// <summary>
      /// Returns a nonzero code only when reading the status property fails, because the wait
      /// before it ends only after a successful read.
      /// </summary>
      protected int _completeDownloadNoTimeOut(IController controller)
      {
         int erroCode = 0;
         Thread.Sleep(1000);

         erroCode = _waitReinitControllerNoTimeout(controller);

         if (erroCode == 0)
         {
            //read device status
            int devObjPropertyID = 112; // Status PID              
            IPropertyData ppStatusPropertyData = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), devObjPropertyID);
            erroCode = _objectAccessService.ReadProperty(controller.DeviceId, ref ppStatusPropertyData);

            if (erroCode == 0)
            {
               if (ppStatusPropertyData.IsValid())
               {
                  Check.Invariant(ppStatusPropertyData.IsValid());
                  controller.DeviceObject().SetData(devObjPropertyID, ppStatusPropertyData.Value);
               }
            }
         }

         return erroCode;
      }

      /// <summary>
      /// Polls SystemStatus until a read succeeds, sleeping kSleepTimeWaitForIdle between tries, so
      /// it can block forever if the device never answers. The loop runs until shouldExitLoop
      /// becomes false, and the starting value of 53 is always overwritten by the first read.
      /// </summary>
      protected int _waitReinitControllerNoTimeout(IController controller)
      {
         //INITIALIZING =53 from eDeviceStatus
         //from here returns sent by the server
         int oneRetCode = 53;

         bool shouldExitLoop = true;

         int devId = controller.DeviceId;
         int devObjPropertyID = controller.DeviceObject()[eBACnetPropertyIdentifier.SystemStatus].BACnetPropertyIdentifier;

         IPropertyData ppData = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), devObjPropertyID);
         while (shouldExitLoop)
         {
            oneRetCode = _objectAccessService.ReadProperty(devId, ref ppData);
            if (oneRetCode == BACnetUtility.kNoError)
            {
               shouldExitLoop = false;
            }
            else
            {
               Thread.Sleep(DownloadFirmwareProcedure.kSleepTimeWaitForIdle);
            }
         }

         return oneRetCode;
      }

      virtual protected int _downloadStream(IController controller)
      {
         IMotorolaInterpreter motorolaInterpreter = new MotorolaInterpreter();

         byte[] fileDataStream = motorolaInterpreter.GetByteArray(_params.FileName, false);
         int crc = motorolaInterpreter.Checksum;
         int fileLen = fileDataStream.Length;

         float nRecords = (float)fileLen;
         // The progress step is computed from the payload alone. For example, 10000 bytes with
         // 400-byte records gives 25 records and a step of 4 percent.
         _progressStep = 100.0f / (float)((nRecords / _recordLen));

         _updateProgressBar(ProcedureProgressState.eDownloadStarting);

         // Uses File object instance 1, which must match the instance given to _performDownload
         // below.
         int newFileObjId = BACnetUtility.MakeObjIdentifier((int)eBACnetObjectTypes.File, Convert.ToInt32(1));
         int ret = _sendStartDonwloadRequest(controller, newFileObjId);

         if (ret != 0)
         {
            LogTracer.WriteError("Error -> _sendStartDonwloadRequest " + ret);
            return ret;
         }

         // FX Specific Header
         byte[] fileReady = new byte[fileLen + 8];

         // The 8-byte header is the payload length followed by the checksum, each reversed from
         // BitConverter's host order. On a little-endian host this makes them big-endian, so a
         // length of 10000 is written as 00 00 27 10.
         byte[] lenData = BitConverter.GetBytes(fileLen);
         System.Array.Reverse(lenData);
         System.Array.Copy(lenData, 0, fileReady, 0, lenData.Length);

         byte[] crcData = BitConverter.GetBytes(crc);
         System.Array.Reverse(crcData);
         System.Array.Copy(crcData, 0, fileReady, lenData.Length, crcData.Length);            

         System.Array.Copy(fileDataStream, 0, fileReady, 8, fileDataStream.Length);


         _updateProgressBar(ProcedureProgressState.eWaitErasingFlash);
         // The controller erases its flash after the start request, so writing begins only once it
         // reports idle.
         ret = _waitForIdleStatus(controller);
         if (ret != 0)
         {
            LogTracer.WriteError("Error -> _waitForIdleStatus " + ret);
            return ret;
         }


         if (this._worker.CancellationPending)
         {
            // The code -1 marks a cancel, which Begin treats like success for the
            // reinitialize-and-wait path.
            ret = -1;
            return ret;
         }
         ret = _performDownload(controller, 1, fileReady);
         if (ret != 0)
         {
            _updateProgressBar(ProcedureProgressState.eError);
            LogTracer.WriteError("Error -> _performDownload" + ret);
            return ret;
         }

         _updateProgressBar(ProcedureProgressState.eWaitForFileSystem);
         ret = _sendEndDonwloadRequest(_params.Controller, newFileObjId);
         Thread.Sleep(2000);
         if (ret != 0)
         {
            LogTracer.WriteError("Error -> _sendEndDonwloadRequest" + ret);
            return ret;
         }

         return ret;
      }

      virtual protected int _performDownload(IController controller, int fileObjInstance, byte[] byteStream)
      {
         // The (Int16) length casts below also need each record to fit in a short.
         Check.Ensure(this._recordLen > 0);
         Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);


         int retCode = -1;         
         // The family ID is looked up as an uppercase hexadecimal string to decide whether records
         // that are all filler bytes may be left unwritten.
         bool bSkipInvalidRecord = DeviceInfosDBManager.Instance().SkipInvalidRecord(((IFxController)controller).FamilyID.ToString("X"));
         int iRecordLen = _recordLen;

         // Ceiling division, so 1008 bytes with 400-byte records gives 3 records at offsets 0, 400
         // and 800, the last one 208 bytes long.
         int nRecords = byteStream.Length / iRecordLen;
         int rest = byteStream.Length % iRecordLen;

         if (rest != 0)
         {
             nRecords += 1;
         }
         int byteArrayOffset = 0;
         int  offset = 0;
         for (int i = 0; i < nRecords; i++)
         {
            if (this._worker.CancellationPending)
            {
               retCode = -1;
               break;
            }

            // Are we the at last Record ?
            if ((i == (nRecords - 1)) && (rest != 0))
            {
               iRecordLen = rest;
            }

            byte[] data = new byte[iRecordLen];
            System.Array.Copy(byteStream, byteArrayOffset, data, 0, iRecordLen);
            Console.WriteLine("Writing.....record " + i + " Data: " + data + " Offset " + byteArrayOffset);
            // A fresh copy of the offset is passed by ref on each write, so whatever the service
            // writes back never shifts the loop's own position.
            offset = byteArrayOffset;

            if (bSkipInvalidRecord)
            {
                // The record is sent unless every byte matches _isInvalidRecord.
                if (!System.Array.TrueForAll(data, _isInvalidRecord))
                {
                    retCode = _fileAccessService.AtomicWriteFile(controller.DeviceId, fileObjInstance, ref offset, (Int16)data.Length, data);
                    // This pause after each write paces the requests to the controller.
                    Thread.Sleep(200);    
                }
            }
            else
            {
                retCode = _fileAccessService.AtomicWriteFile(controller.DeviceId, fileObjInstance, ref offset, (Int16)data.Length, data);
                Thread.Sleep(200);
            }

            if (retCode != 0)
            {
               break;        // err, something went wrong, we get out of the loop
            }

            // Progress advances even for records that were skipped, so the bar still moves across
            // runs of filler bytes.
            _updateProgressBar(this._progressStep, ProcedureProgressState.eDownloading);

            // Update Byte array offset
            byteArrayOffset += iRecordLen;
         }

         return retCode;
      }
   }
}
