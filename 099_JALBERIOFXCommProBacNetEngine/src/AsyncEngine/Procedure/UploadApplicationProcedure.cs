/*
 * Uploads an application from a controller as two BACnet file objects, instance 2 and instance 3.
 * Each goes through a start request, chunked AtomicReadFile calls and an end request. File 2 is
 * concatenated and saved beside the target as a .txt file. If the controller family supports
 * UPLOAD_APPLICATION, file 3 is uploaded as a small file-system image. Its first entry is
 * extracted and decompressed to the target path, then synchronized with the file 2 bytes, and the
 * result is written over that same path. Progress per chunk is derived from file sizes read before
 * the transfer.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;

using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;

using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.Application;

using JALBERIO.FXCommProBACnetApp.Client.Application;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class UploadApplicationProcedure : UploadProcedure
    {
        #region Constructor
        public UploadApplicationProcedure(IObjectAccessService objectAccessService, 
                                          IFileAccessService fileAccessService, 
                                          IRemoteDeviceManagementService remoteDeviceService)
            :base(objectAccessService, fileAccessService, remoteDeviceService)
        { }

        #endregion Constructor

        #region Public functions

        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // Starts false, so a disconnected driver or pending cancellation reports failure
            // without any transfer.
            bool ok = false;
            
            List<byte[]> maPBufferList = new List<byte[]>();
            List<byte[]> jalberioFileSystem = new List<byte[]>();
            
            byte[] maPStream = null;
            byte[] jFileSStream = null;
            
            //NOTE: polymorphism: all procedures are "wrapper" procedures ... ALWAYS progress
            _worker = worker;
            _eDoWorkEventArgs = e;

            // Defaults to one percent per chunk; it is replaced only for an operational
            // controller.
            _progressStep = 1f;
            ProgressValue = 0;

			if (_remoteDeviceService.IsConnected && !worker.CancellationPending)
            {
                //NOTE: Retrieve controller information
                _params = (UploadApplicationFileProcedureParams)e.Argument;

                IController controller = _params.Controller;

                Check.Invariant(controller != null);

                if(controller.IsOperational())
                {
                    // Reads property 42 of file objects 2 and 3 and sums them. It keeps 100 for
                    // file 2 if that read fails and adds nothing for file 3 on failure.
                    int memblksize = 100;

                    int targetObjID = BACnetUtility.MakeObjIdentifier((int)BACnet.Core.eBACnetObjectTypes.File, Convert.ToInt32(2));

                    IPropertyData BlkSize = new PropertyData(targetObjID, 42);

                    int result = _objectAccessService.ReadProperty(controller.DeviceId, ref BlkSize);

                    if (result == BACnetUtility.kNoError)
                    {
                        memblksize = Convert.ToInt32(BlkSize.Value);
                    }
                    //NOTE: calculate total progress in a number of chunks prog of the total upload size
                    targetObjID = BACnetUtility.MakeObjIdentifier((int)BACnet.Core.eBACnetObjectTypes.File, Convert.ToInt32(3));

                    BlkSize = new PropertyData(targetObjID, 42);

                    result = _objectAccessService.ReadProperty(controller.DeviceId, ref BlkSize);

                    if (result == BACnetUtility.kNoError)
                    {
                        memblksize += Convert.ToInt32(BlkSize.Value);
                    }

                    //NOTE: Calculate steps in percentages
                    _progressStep = 100.0f / ((float)memblksize / (float)_recordLen);
                }
                
                // Upload the MA file
                ok = _beginUploadProcedure(Convert.ToInt32(2), controller, maPBufferList);

                if (ok)
                {
                    maPStream = _saveStream(maPBufferList);

                    // Example: "plant.apd" becomes "plant.txt"; the last four characters are
                    // dropped whatever they are.
                    string jalberioFilename = _params.FileName.Substring(0, _params.FileName.Length - ".apd".Length) + ".txt";
                    
                    CommProUtility.SaveByteArrayToDisk(jalberioFilename, maPStream);
                }

                IFxController fxController = _params.Controller as IFxController;

                // The family ID is looked up as uppercase hexadecimal text, so 26 becomes "1A".
                string familyIDVal = fxController.FamilyID.ToString("X");

                bool uploadApplication = DeviceInfosDBManager.Instance().IsCapabilitySupported(familyIDVal, eControllerCapability.UPLOAD_APPLICATION.ToString());

                // Without UPLOAD_APPLICATION support, ok keeps the file 2 result and nothing is
                // written to FileName.
                if (ok)
                {
                    if (uploadApplication)
                    {
                        jalberioFileSystem.Clear();

                        ok = _beginUploadProcedure(Convert.ToInt32(3), controller, jalberioFileSystem);

                        if (ok)
                        {
                            jFileSStream = _saveStream(jalberioFileSystem);

                            // Writes the decompressed first entry of the file-system image to
                            // FileName. It is later overwritten by the synchronized version when
                            // synchronization and saving succeed.
                            CommProUtility.ZIP_Decompress(_retriveFile(3, jFileSStream), _params.FileName);
                        }

                        Stream apdSynched = null;

                        if (ok)
                        {
                            try
                            {
                                // Decompresses the same entry again in memory as input for
                                // synchronization with the file 2 bytes.
                                byte[] jalberioFileSystemNew = CommProUtility.ZIP_Decompress(_retriveFile(3, jFileSStream));

                                apdSynched = _executeApplicationSynchronization(maPStream, jalberioFileSystemNew);
                            }
                            catch (FxApplicationSynchronizerException ex)
                            {
                                LogTracer.WriteException("UploadApplicationProcedure " + ex.Message, ex);

                                // Callers read this code from the params; FileName still holds the
                                // unsynchronized decompressed file at this point.
                                _params.ErrorCode = UploadApplicationReport.eErrorAppSynchronization;

                                ok = false;
                            }
                        }

                        if (ok)
                        {
                            try
                            {
                                _saveSynchronizedAPD(apdSynched);
                            }
                            catch (FxApplicationSynchronizerException ex)
                            {
                                LogTracer.WriteException("UploadApplicationProcedure " + ex.Message, ex);

                                // Saving failures get their own code so callers can tell them
                                // apart from synchronization failures.
                                _params.ErrorCode = UploadApplicationReport.eErrorSavingSynchronizedAPD;

                                ok = false;
                            }
                            
                        }
                    }
                }
            }
            else
            {
                ok = false;
            }

            return ok;
        }
        //-------------------------------------------------------
       public override void Cancel()
        {
            // Only flags the event args stored by Begin, so Begin must have run first.
            _eDoWorkEventArgs.Cancel = true;

            LogTracer.WriteMessage("UploadApplicationProcedure::Cancel");
        }
        #endregion Public functions

        #region Private functions

        private Stream _executeApplicationSynchronization(byte[] newAppStream, byte[] ApdStreamToBeSynch)
        {
            // Wraps any failure in FxApplicationSynchronizerException so that Begin's catch turns
            // it into eErrorAppSynchronization. The factory takes the decompressed APD first and
            // the file 2 bytes second.
            Stream apdSynchronized = null;

            try
            {
                CommProApplicationSynchronizerFactory syncronizerFactory = new CommProApplicationSynchronizerFactory(ApdStreamToBeSynch, newAppStream);

                Synchronizer synchronizer = syncronizerFactory.createInstance();

                apdSynchronized = synchronizer.Synchronize();
            }
            catch (Exception exception)
            {
                throw new FxApplicationSynchronizerException(exception.Message, exception);
            }
            
            return apdSynchronized;
        }
        //-------------------------------------------------------
        private void _saveSynchronizedAPD(Stream ApdStreamSynched)
        {
            // Overwrites FileName through FileMode.Create, reading the synchronized stream from
            // its current position. Both streams are closed in finally, the input one even when
            // writing fails, and errors are rethrown as FxApplicationSynchronizerException.
            FileStream fstream = null;

            try
            {
                byte[] buffer = new byte[ApdStreamSynched.Length];

                ApdStreamSynched.Read(buffer, 0, buffer.Length);

                fstream = new FileStream(_params.FileName, System.IO.FileMode.Create);

                fstream.Write(buffer, 0, buffer.Length);
            }
            catch (Exception exception)
            {
                throw new FxApplicationSynchronizerException(exception.Message, exception);
            }
            finally
            {
                ApdStreamSynched.Close();

                if (fstream != null)
                {
                    fstream.Close();
                }
            }
        }
        //-------------------------------------------------------
        private byte[] _saveStream(List<byte[]> bufferList)
        {
            // Concatenates the chunks in list order into one array. Chunks of 400, 400 and 150
            // bytes give 950 bytes, with the third starting at offset 800; an empty list gives an
            // empty array.
            byte[] b;

            int filesize = 0;

            for (int i = 0; i < bufferList.Count; ++i)
            {
                filesize += bufferList[i].Length;
            }

            b = new byte[filesize];
            int j = 0;

            for (int i = 0; i < bufferList.Count; ++i)
            {
                bufferList[i].CopyTo(b, j);
                j += bufferList[i].Length;
            }
            return b;
        }
        //-------------------------------------------------------
        private byte[] _retriveFile(int fileId, byte[] jalberioFileSystem)
        {
            // Parses a 12-byte header whose last byte holds the entry count, followed by 10-byte
            // entries. Only the first entry is read, with bytes 2-5 as its length and bytes 6-9 as
            // its offset.
            byte[] fileData = null;

            if (jalberioFileSystem == null)
            {
                throw new ArgumentNullException("jalberioFileSystem");
            }

            if (jalberioFileSystem.Length < 12)
            {
                throw new InvalidDataException("File system header is truncated");
            }

            byte[] jalberioHeaders = new byte[12];

            Array.Copy(jalberioFileSystem, 0, jalberioHeaders, 0, 12);

            int jalberioFileNumbers = jalberioHeaders[11];

            // Rejects a zero count or an entry table that extends past the data; with 3 entries
            // the buffer must hold at least 12 + 30 = 42 bytes.
            if ((jalberioFileNumbers < 1) || (12 + (jalberioFileNumbers * 10) > jalberioFileSystem.Length))
            {
                throw new InvalidDataException("File system entry table is out of range");
            }

            byte[] jalberioEntries = new byte[jalberioFileNumbers * 10];

            Array.Copy(jalberioFileSystem, 12, jalberioEntries, 0, jalberioEntries.Length);

            byte[] tmpLengthFileBuffer = new byte[4];

            Array.Copy(jalberioEntries, 2, tmpLengthFileBuffer, 0, 4);

            ulong lengthFile = _getValue(tmpLengthFileBuffer);


            byte[] tmpOffsetFileBuffer = new byte[4];

            Array.Copy(jalberioEntries, 6, tmpOffsetFileBuffer, 0, 4);

            ulong offsetFile = _getValue(tmpOffsetFileBuffer);

            // Checking the offset first and then comparing the length with the remaining bytes
            // avoids the overflow that offset + length could cause. Example: offset 44 and length
            // 256 need at least 300 bytes.
            if ((offsetFile > (ulong)jalberioFileSystem.Length) || (lengthFile > (ulong)jalberioFileSystem.Length - offsetFile))
            {
                throw new InvalidDataException("File entry is out of range");
            }

            fileData = new byte[lengthFile];

            Array.Copy(jalberioFileSystem, Convert.ToInt32(offsetFile), fileData, 0, Convert.ToInt32(lengthFile));

            return fileData;
        }
        //-------------------------------------------------------
        private ulong _getValue(byte[] vals)
        {
            // Reads the bytes as a big-endian unsigned number: [0x00, 0x00, 0x01, 0x2C] gives
            // 1*256 + 44 = 300.
            int MULTIPLIER = 1;

            ulong values = 0;

            for (int i = vals.Length - 1; i >= 0; --i)
            {
                values += Convert.ToUInt64(vals[i] * MULTIPLIER);

                MULTIPLIER *= 256;
            }

            return values;
        }
        //-------------------------------------------------------
        private bool _beginUploadProcedure(int fileInstance, IController controller, List<byte[]> bufferList)
        {
            bool ok = false;

            // Returns false without sending any request when the controller is null or not online.
            if ((controller != null) && (controller.NetworkStatus == NetworkStatus.Online))
            {
                int objId = BACnetUtility.MakeObjIdentifier(Convert.ToInt32(BACnet.Core.eBACnetObjectTypes.File), Convert.ToInt32(fileInstance));

                int errorCode = _sendStartUploadRequest(controller, objId);

                if (errorCode != BACnetUtility.kNoError)
                {
                    LogTracer.WriteError("Error -> _sendStartUploadRequest " + errorCode);

                    //IMPORTANT: don't call end of downlaod "if 'initiate' command has been failed yet" plz!
                    return false;
                }

                // The upload counts as done unless the read loop or the end request fails.
                ok = true;

                // _performUpload appends the chunks to bufferList. Its loop ends on the first
                // non-success code, and only 25 is accepted here as a normal finish.
                errorCode = _performUpload(controller, objId, bufferList);

                _updateProgressBar(0, ProcedureProgressState.eUploadStarting);

                if (errorCode != 25)
                {
                    LogTracer.WriteError("Error -> _performUpload " + errorCode);

                    ok = false;
                }

                // The end request is sent after any successful start, even when the reads failed,
                // and its failure also fails the upload.
                errorCode = _sendEndUploadRequest(controller, objId);

                if (errorCode != BACnetUtility.kNoError)
                {
                    LogTracer.WriteError("Error -> _sendEndDonwloadRequest " + errorCode);

                    ok = false;
                }
            }
            else
            {
                ok = false;
            }

            return ok;
        }
        //-------------------------------------------------------
        virtual protected int _performUpload(IController controller, int objId, List<byte[]> bufferList)
        {
            // Reads from byte position accessMethod, asking for _recordLen bytes. The service
            // reports the bytes actually returned through actualRecordCount, which advances the
            // position. Example: replies of 400, 400 and 150 bytes move the position through 0,
            // 400, 800 and 950.
            Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);

            int errorCode = -1;

            int accessMethod = 0;

            short actualRecordCount = _recordLen;

            byte[] fileData = null;

            bool while_boolean = true;
            
            while (while_boolean)
            {
                errorCode = _fileAccessService.AtomicReadFile(controller.DeviceId, objId, accessMethod, ref actualRecordCount, out fileData);

                LogTracer.WriteMessage("Atomic read ");
                
                accessMethod += actualRecordCount;

                if (errorCode != BACnetUtility.kNoError)
                {
                    break;
                }

                // A short reply is copied into an array of exactly actualRecordCount bytes, so
                // only returned data reaches bufferList.
                if (actualRecordCount != _recordLen)
                {
                    byte[] EOF = new byte[actualRecordCount];

                    Array.Copy(fileData, EOF, actualRecordCount);

                    fileData = EOF;
                }

                bufferList.Add(fileData);

                // Each chunk adds the percentage computed in Begin, whatever its actual size.
                _updateProgressBar(_progressStep, ProcedureProgressState.eNoState);
            }

            return errorCode;
        }
        //-------------------------------------------------------
        private byte[] _JoinUploadMessages(List<byte[]> ByteArrayList)
        {
            // Expects each message to start with 4 header bytes, of which bytes 1-3 are a
            // big-endian byte offset, and strips them when joining. Each offset must equal the
            // bytes joined so far: the first must be 0, and after a 400-byte payload the next must
            // be 400. Any gap or reordering returns null.
            byte[] allByes = null;

            int totalLength = 0;

            for (int kk = 0; kk < ByteArrayList.Count; ++kk)
            {
                totalLength += (ByteArrayList[kk].Length - 4);
            }

            allByes = new byte[totalLength];

            int z = 0;

            uint currentRecordNumber = 0;

            uint recordNumber = 0;

            for (int i = 0; i < ByteArrayList.Count; ++i)
            {
                recordNumber = (uint)(ByteArrayList[i][1] * 65536);

                recordNumber += (uint)(ByteArrayList[i][2] * 256);

                recordNumber += (uint)(ByteArrayList[i][3]);

                if (recordNumber == currentRecordNumber)
                {
                    int streamLength = ByteArrayList[i].Length - 4;

                    Array.Copy(ByteArrayList[i], 4, allByes, z, streamLength);
                    
                    z += streamLength;

                    currentRecordNumber = (uint)(currentRecordNumber + streamLength);
                }
                else
                {
                    return null;
                }
            }

            return allByes;
        }
        //-------------------------------------------------------
        #endregion Public functions

        #region Private data members

        private float _progressStep;

        /// <summary>
        /// Set in Begin from e.Argument and read later when saving the synchronized APD, so
        /// _saveSynchronizedAPD depends on Begin having run.
        /// </summary>
        protected UploadApplicationFileProcedureParams _params;

        /// <summary>
        /// Bytes requested per AtomicReadFile, and the chunk size used to turn file sizes into
        /// progress steps.
        /// </summary>
        private short _recordLen = 400;
        #endregion Private data members
    }
}
