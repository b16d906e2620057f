/*
 * Downloads a controller application over BACnet and then restarts the controller. Begin first
 * checks the application stream against the controller. It writes the stream into file object 2
 * and, when enabled and supported, writes a packed image holding the compressed database into file
 * object 3. It then reinitializes the device and waits for it to report operational.
 * _downloadStream wraps each file in a start request, an idle wait, the record writes, an end
 * request and a second idle wait. _performDownload splits the bytes into AtomicWriteFile records
 * of _recordLen bytes, so Begin must set _recordLen and _progressStep before any download.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.ComponentModel;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using System.IO;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FxCommProBACnet.Driver;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    internal class DownloadApplicationProcedure : DownloadProcedure
    {
        /// <summary>
        /// Pause in milliseconds after each record write in _performDownload.
        /// </summary>
        private const int kSleepTimeBetweenWrite = 200;

        /// <summary>
        /// Payload bytes per AtomicWriteFile record, set in Begin from the device's MaxAPDULength;
        /// both download methods require it to be positive.
        /// </summary>
        private int _recordLen;
        /// <summary>
        /// Progress added after each record is written; recomputed before each stream so the steps
        /// add up to that stream's share of the bar.
        /// </summary>
        private float _progressStep;

        /// <summary>
        /// Taken from e.Argument in Begin; also carries the resulting ErrorCode back to the caller.
        /// </summary>
        protected DownloadAppProcedureParams _params;

        public DownloadApplicationProcedure(IObjectAccessService objectAccessService, IFileAccessService fileAccessService, IRemoteDeviceManagementService remoteDeviceService )
            : base(objectAccessService, fileAccessService, remoteDeviceService)
        { }

        /// <summary>
        /// Returns the base result untouched when a service is disconnected or cancellation is
        /// already pending. Otherwise it returns false when authentication fails, on an exception,
        /// or when a step fails without cancellation.
        /// </summary>
        public override Boolean Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            Boolean res = base.Begin(worker, e);
            this.ProgressValue = 0;

            // This cast is outside the try, so an argument of another type throws out of Begin.
            this._params = (DownloadAppProcedureParams)e.Argument;

            if(_objectAccessService.IsConnected && _fileAccessService.IsConnected && !worker.CancellationPending)
            {
				try
				{
					_eDoWorkEventArgs.Cancel = false;
                    LogTracer.WriteMessage("Start Download!!!");

                    Byte[] appStream = _params.CommProBACnetApplication.ExportStream();
                    // The database archive is built from the application's file name even when
                    // database download is disabled.
                    Byte[] database = CommProUtility.ZIP_Compress(_params.CommProBACnetApplication.FileName);

                    Boolean bResult = _authentication(_params.FxController(), appStream);
                    res = bResult;
					if (bResult)
					{
                        // The profile is removed only after both ID checks have passed.
                        _removeControllerProfile(_params.Controller);

						Int32 maxApduLenAccepted = Convert.ToInt32(_params.Controller.DeviceObject()[eBACnetPropertyIdentifier.MaxAPDULength].Value);

						// Example: a MaxAPDULength of 480 gives 400-byte records.
						_recordLen = maxApduLenAccepted - 80; // 80 Bytes of margin

                        IFxController controller = _params.Controller as IFxController;

                        String familyId = controller.FamilyID.ToString("X");
                        Boolean supportUploadApp = DeviceInfosDBManager.Instance().IsCapabilitySupported(familyId, eControllerCapability.UPLOAD_APPLICATION.ToString());
                        // With the capability, the application stream fills 50 of the bar and the
                        // database the other 50; without it, the application fills 100. Example:
                        // 40000 bytes in 400-byte records is 100 records, so each step is 0.5 or
                        // 1.0.
                        if (supportUploadApp)
                        {
                            float maxLength = appStream.Length;
                            _progressStep = 50 / (maxLength / _recordLen);
                        }
                        else
                        {
						    // Stream length is pretty the same than real size so we use it for progress calculation
					        float maxLength = appStream.Length;
					        _progressStep = 100 / (maxLength / _recordLen);
                        }

						// Fallback values, restored in finally if reading the current settings
						// throws.
						Int32 initialTimeout = 25;
						Int32 initialNumberOfRetry = 3;
                        Int32 resUpload = 0;

						try
						{
							initialTimeout = PrivateTransfertWrapper.GetCurrentTimeout();
							initialNumberOfRetry = PrivateTransfertWrapper.GetCurrentNumberOfRetry();

							// For download procedure it is necessary to extend the timeout because flash writing can take a long time
							PrivateTransfertWrapper.SetSpecialTimeoutForDownloadProcedure(60, 10);

                            // File object instance 2 receives the application stream.
                            Int32 objId = BACnetUtility.MakeObjIdentifier((Int32)eBACnetObjectTypes.File, Convert.ToInt32(2));
                            resUpload = _downloadStream(_params.Controller, objId, appStream);

                            // The database is sent only after the application stream succeeded and
                            // the option is on; without the capability it is skipped with no
                            // error.
                            if (resUpload == 0 && _params.EnableApplicationDatabaseDownload)
                            {
                                if (supportUploadApp)
                                {
                                    Dictionary<Int32, Byte[]> _trendItems = new Dictionary<Int32, Byte[]>();

                                    // Key 3 becomes the file id byte in the image's only
                                    // descriptor.
                                    _trendItems.Add(3, database);

                                    UInt32 appId = CommProUtility.GetApplicationID(ref appStream);

                                    Int32 objAppId = BACnetUtility.MakeObjIdentifier((Int32)eBACnetObjectTypes.File, Convert.ToInt32(3));

                                    Byte[] trendStream = _buildJalberioFileSystem(appId, _trendItems);

                                    float maxLength = database.Length;
                                    // The written image is 22 bytes longer than the database
                                    // (12-byte header plus one 10-byte descriptor), so the record
                                    // count can exceed this estimate by one.
                                    _progressStep = 50 / (maxLength / _recordLen);

                                    resUpload = _downloadStream(_params.Controller, objAppId, trendStream);
                                }
                            }
						}
						catch (System.Exception)
						{
							// Any exception during the writes becomes code -1; the timeouts are
							// restored here and again in finally.
							resUpload = -1;
							PrivateTransfertWrapper.SetSpecialTimeoutForDownloadProcedure(initialTimeout, initialNumberOfRetry);
						}
						finally
						{
							// Reset to default values
							PrivateTransfertWrapper.SetSpecialTimeoutForDownloadProcedure(initialTimeout, initialNumberOfRetry);
						}

						// The device is reinitialized whatever the result of the writes.
						_updateProgressBar(ProcedureProgressState.eRestarting);

						String barcode = String.Empty;
						ReinitializeType type = ReinitializeType.Warm;

						// A cancelled procedure asks for a cold restart instead of a warm one.
						if (worker.CancellationPending)
						{
							type = ReinitializeType.Cold;
						}

						_remoteDeviceService.ReinitializeDevice(_params.Controller.DeviceId, type, barcode);

						if (resUpload == 0)
						{
							// Only after clean writes: _completeDownload, then _genericWait
							// polling _isControllerOperational; the first nonzero code is kept.
							resUpload = _completeDownload(_params.Controller);
                            if (resUpload == 0)
                            {
                                resUpload = _genericWait(5000, 5, _params.Controller, _isControllerOperational);
                            }
                            res = resUpload == 0 ? true : false;
						}

						// A failure after cancellation is not shown as an error and does not set
						// ErrorCode.
						if (resUpload != 0 && !_worker.CancellationPending)
						{
							_updateProgressBar(ProcedureProgressState.eError);
							_params.ErrorCode = resUpload;
							res = resUpload == 0 ? true : false;
						}

						if (resUpload == -111) // Not an ACK
						{
                            _setOffLineNetworkStatus(_params.Controller);
						}

						LogTracer.WriteMessage("END Download!!! code:" + resUpload);
					}
					else
					{
						// A failed customer ID check also lands here, because _authentication
						// covers both checks.
						_params.ErrorCode = -1001; // wrong family ID
					}
				}
				catch (Exception ex)
				{
                    // Logged and reported as an error state; ErrorCode is left unchanged.
                    LogTracer.WriteException("DownloadApplicationProcedure", ex);
					res = false;
					_updateProgressBar(ProcedureProgressState.eError);
				}
				
            }

            return res;
        }

        public override void Cancel()
        {
            // This only marks the event args; the record loop in _performDownload stops by polling
            // _worker.CancellationPending.
            _eDoWorkEventArgs.Cancel = true;
        }

        /// <summary>
        /// Packs files into one image: a 12-byte header, one 10-byte descriptor per file, then the
        /// file contents in the same order. Header: bytes 0-1 checksum, 2-5 total length, 6-9
        /// application id, 10 zero, 11 file count. Descriptor: byte 0 file id, byte 1 zero, 2-5
        /// length, 6-9 offset from the image start. All multi-byte fields are big-endian. Example:
        /// one 1000-byte file gets offset 22 and a total length of 1022.
        /// </summary>
        private Byte[] _buildJalberioFileSystem(UInt32 applicationId, Dictionary<Int32, Byte[]> files)
        {
            Byte[] trendFileSystem = null;

            Byte[] header = null;
            Byte[] fileDescriptor = null;
            Byte[] records = null;

            Int32 trendIndex = 0;
            Int32 actualOffset = 0;

            Int32 actualSeqId = 0;

            header = new Byte[12];
            fileDescriptor = new Byte[10];
            records = new Byte[10 * files.Count];

            // File data starts right after the header and all descriptors.
            trendIndex = header.Length + records.Length;
            // Both loops enumerate the same unchanged dictionary, so the offsets written here
            // match the copy order below.
            foreach (int fileId in files.Keys)
            {
                fileDescriptor[0] = Convert.ToByte(fileId);//File Id

                //Trend Length
                fileDescriptor[2] = (Byte)((files[fileId].Length & 0xFF000000) >> 24);
                fileDescriptor[3] = (Byte)((files[fileId].Length & 0x00FF0000) >> 16);
                fileDescriptor[4] = (Byte)((files[fileId].Length & 0x0000FF00) >> 8);
                fileDescriptor[5] = (Byte)((files[fileId].Length & 0x000000FF));

                //Trend Offset
                fileDescriptor[6] = (Byte)((trendIndex & 0xFF000000) >> 24);
                fileDescriptor[7] = (Byte)((trendIndex & 0x00FF0000) >> 16);
                fileDescriptor[8] = (Byte)((trendIndex & 0x0000FF00) >> 8);
                fileDescriptor[9] = (Byte)((trendIndex & 0x000000FF));

                fileDescriptor.CopyTo(records, actualOffset);
                trendIndex += files[fileId].Length;
                actualOffset += 10;
            }

            actualOffset = 12;
            // trendIndex now equals the whole image size.
            trendFileSystem = new Byte[trendIndex];
            records.CopyTo(trendFileSystem, actualOffset);

            actualOffset += records.Length;
            foreach (int fileId in files.Keys)
            {
                files[fileId].CopyTo(trendFileSystem, actualOffset);
                actualOffset += files[fileId].Length;
            }

            // The header is written last; its 12 bytes stay zero until now, and bytes 0-1 are
            // still zero while the checksum is summed.
            trendFileSystem[11] = (Byte)(files.Count);
            trendFileSystem[10] = 0;

            //ApplicationID 
            trendFileSystem[6] = (Byte)((applicationId & 0xFF000000) >> 24);
            trendFileSystem[7] = (Byte)((applicationId & 0x00FF0000) >> 16);
            trendFileSystem[8] = (Byte)((applicationId & 0x0000FF00) >> 8);
            trendFileSystem[9] = (Byte)((applicationId & 0x000000FF));

            //Total Lenght
            trendFileSystem[2] = (Byte)((trendFileSystem.Length & 0xFF000000) >> 24);
            trendFileSystem[3] = (Byte)((trendFileSystem.Length & 0x00FF0000) >> 16);
            trendFileSystem[4] = (Byte)((trendFileSystem.Length & 0x0000FF00) >> 8);
            trendFileSystem[5] = (Byte)((trendFileSystem.Length & 0x000000FF));

            // The checksum is the byte sum modulo 256. Example: a sum of 0x1234 stores 0x34 in
            // byte 1, and byte 0 is always zero because of the mask.
            for (int i = 0; i < trendFileSystem.Length; i++)
            {
                actualSeqId += trendFileSystem[i];
                actualSeqId = actualSeqId & 0x000000FF;
            }

            trendFileSystem[0] = (Byte)((actualSeqId & 0x0000FF00) >> 8);
            trendFileSystem[1] = (Byte)((actualSeqId & 0x000000FF));

            return trendFileSystem;
        }

        /// <summary>
        /// Runs the customer ID check only if the family ID check passed. Any exception counts as a
        /// failure, and the progress state shows which check failed.
        /// </summary>
        protected Boolean _authentication(IFxController controller, Byte[] appStream)
        {
			Boolean res = false;

			try
			{
				res = _CheckFamilyID(_params.FxController(), appStream);
			}
			catch (System.Exception)
			{
				res = false;
			}
			finally
			{
				if (!res)
				{
					_updateProgressBar(ProcedureProgressState.eCheckFamilyIDFailed);
				}
			}

			if (res)
			{
				try
				{
					res &= _CheckCustomerID(_params.FxController(), appStream);
				}
				catch (System.Exception)
				{
					res = false;
				}
				finally
				{
					if (!res)
					{
						_updateProgressBar(ProcedureProgressState.eCheckCustomerIDFailed);
					}
				}
			}

			return res;
		}

        /// <summary>
        /// Returns the first nonzero code from the sequence, or 0 when every step succeeds; the
        /// controller must be online.
        /// </summary>
        protected virtual int _downloadStream(IController controller, Int32 fileobjId, Byte[] stream)
        {
			Check.Ensure(_recordLen > 0);
			Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);

			Int32 res = 0;

			_updateProgressBar(ProcedureProgressState.eDownloadStarting);

			res = _sendStartDonwloadRequest(controller, fileobjId);
			LogTracer.WriteMessage("_sendStartDonwloadRequest fileObjId: " + fileobjId + " code:" + res);
			if (res != 0)
			{
				return res;
			}

			// After the start request the device must return to idle, shown as flash erasing,
			// before any record is written.
			_updateProgressBar(ProcedureProgressState.eWaitErasingFlash);
			res = _waitForIdleStatus(controller);
			LogTracer.WriteMessage("_waitForIdleStatus code:" + res);
			if (res != 0)
			{
				return res;
			}

			res = _performDownload(controller, fileobjId, stream);
			LogTracer.WriteMessage("_performDownload code:" + res);
			if (res != 0)
			{
				return res;
			}

			_updateProgressBar(ProcedureProgressState.eWaitForFileSystem);
			res = _sendEndDonwloadRequest(controller, fileobjId);
			LogTracer.WriteMessage("_sendEndDonwloadRequest code:" + res);
			if (res != 0)
			{
				return res;
			}

			res = _waitForIdleStatus(controller);
			LogTracer.WriteMessage("_waitForIdleStatus code:" + res);
			if (res != 0)
			{
				return res;
			}

			return res;
        }

        /// <summary>
        /// Writes ceil(length / _recordLen) records. Example: 1000 bytes with 400-byte records
        /// gives writes of 400, 400 and 200 at offsets 0, 400 and 800. An empty stream runs no
        /// write and returns -1.
        /// </summary>
        protected virtual Int32 _performDownload(IController controller, Int32 fileObjInstance, Byte[] byteStream)
        {
			Check.Ensure(_recordLen > 0);
			Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);

			Int32 res = -1;
			Int32 dataLen = _recordLen;

			Int32 ndx = byteStream.Length / dataLen;
			Int32 remainder = byteStream.Length % dataLen;

			if (remainder != 0)
			{
				ndx++;
			}

			Int32 actualOffset = 0;
			Int32 offset = 0;

			for (Int32 i = 0; i < ndx; i++)
			{
				// Cancellation between records ends the download with -1.
				if(_worker.CancellationPending)
				{
					res = -1;
					break;
				}

				if (i == ndx - 1 && remainder != 0)
				{
					dataLen = remainder;
				}

				Byte[] toDownload = new Byte[dataLen];

				Array.Copy(byteStream, actualOffset, toDownload, 0, dataLen);

				Console.WriteLine("Writing.....record " + i + " Data: " + toDownload + " Offset " + actualOffset);

				// A copy is passed by ref, so whatever the service writes back cannot move
				// actualOffset.
				offset = actualOffset;
				// Convert.ToInt16 throws on a record longer than 32767 bytes.
				res = _fileAccessService.AtomicWriteFile(controller.DeviceId, fileObjInstance, ref offset, Convert.ToInt16(toDownload.Length), toDownload);
				if (res != 0)
				{
                    return res;
				}

				_updateProgressBar(_progressStep, ProcedureProgressState.eDownloading);

				Thread.Sleep(kSleepTimeBetweenWrite); // To leave some room for device's calculation

				actualOffset += dataLen;
			}

			return res;
        }

        /// <summary>
        /// True only when the read returns 0, the value is valid, and it converts to Operational; a
        /// successful read is also cached on the device object.
        /// </summary>
        private Boolean _isControllerOperational(IController controller)
        {
			Boolean res = false;

			Int32 systemStatusPropId = 112;
            IPropertyData pid = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), systemStatusPropId);
			Int32 value = _objectAccessService.ReadProperty(controller.DeviceId, ref pid);
			if (value == 0 && pid.IsValid())
			{
				Check.Invariant(pid.IsValid());
				res = CommProConverter.ToBACnetSystemStatus(pid.Value) == eBACnetSystemStatus.Operational;
				controller.DeviceObject().SetData(systemStatusPropId, pid.Value);
			}

			return res;
        }
    }
}
