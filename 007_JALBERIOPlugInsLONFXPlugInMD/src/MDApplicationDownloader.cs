/*
 * Downloads an application from an APD file to a LON device as one long operation that runs either
 * blocking or on a new thread. download() loads the APD through the base class and hands
 * downloadSequence to a LongBlockingOperationHelper. downloadSequence parses the APD and has
 * MDLonStructuresBuilder build the file images. It checks their sizes, writes each one to a
 * numbered file over FTP on a cloned device handle, then waits for the device to restart and
 * brings it back online. abort() sets a shared flag and aborts that cloned handle. A per-device
 * service pin file, guarded by a lock file, is deleted before the writes and then polled to detect
 * the restart.
 */
using System;
using System.Xml;
using System.Diagnostics;
using JALBERIO.Network.LON;
using JALBERIO.Network.LON.LoomWrapper;
using JALBERIO.PlugIns.LON;
using JALBERIO.FX.LONFileInfo;
using JALBERIO.FX.Profiles;
using System.Threading;
using System.IO;
using JALBERIO.Common;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// Adapts FXAPDDownloader to IApplicationDownloader and ILongOperation; the explicit interface
    /// members further down only forward to the base class.
    /// </summary>
    public class MDApplicationDownloader: FXAPDDownloader, IApplicationDownloader, ILongOperation
    {
        //************************
        // Inner DATA for execution
        private byte[] appDBBytes;
        //*************************
        private const int MAX_CHANGE_STATUS_RETRIES = 5;
        private const int MAX_DOWNLOAD_RETRIES = 3;		// Increment this constant to improve the number of retries
        /// <summary>
        /// Upper bound in bytes on the decoded application DB, checked in
        /// verifyConditionsForDownload; 983040 is 960 × 1024.
        /// </summary>
        private const int MAX_APPLICATION_SIZE = 983040;
        /// <summary>
        /// Progress texts passed to progrUpdate; STR_DOWNLOAD_FAILED is followed directly by the
        /// exception message, with no separator.
        /// </summary>
        private const string STR_DOWNLOAD_INITIALIZE = "Initialize system for download...";
        private const string STR_LOADING_DEVICE_PROP = "Loading device properties....";
        private const string STR_VERIFY_CONDITION = "Verify conditions for download..";
        private const string STR_CHANGE_DEVICE_STATUS = "Change device status....";
        private const string STR_WRITE_NV_CONFIG_STRUCT = "Writing nv config struct";
        private const string STR_WAIT_FOR_DEVICE_START_UP = "Waiting for device reboot..";
        private const string STR_WRITE_NV_FIXED_STRUCT = "Writing nv fixed struct";
        private const string STR_WRITE_SISD_INFO = "Writing SISD info";
        private const string STR_DOWNLOAD_NV_INIT = "Downloading NV init values";
        private const string STR_DOWNLOAD_SCPT1 = "Download SCPT1 file";
        private const string STR_DOWNLOAD_SCPT2 = "Download SCPT2 file";
        private const string STR_DOWNLOAD_APP_DB = "Downloading Application";
        private const string STR_DOWNLOAD_FILESIZE = "Downloading file sizes file";
        private const string STR_CHANGE_PROGRAM_ID = "Change program ID";
        private const string STR_DOWNLOAD_COMPLETED = "Download complete";
        private const string STR_DOWNLOAD_FAILED = "Download failed";
        private const string STR_RELOAD_DEVICE_PROFILE = "Reloading device profile...";
        private const string STR_FILE_SYSTEM_CORRUPTED = "Device filesystem is corrupted";
        //*************************
        private const string STR_LOAD_APD_FILE = "Loading APD file...";
        private const string STR_CREATE_LON_CONFIG_DB = "Extracting LON config DB from APD..";
        //*************************
        private const string STR_EXPLORE_DEVICE = "Exploring device profile...";
        private const string STR_UPDATE_CATALOG = "Updating LON catalog...";
        //*************************
        private const string STR_FAILED_TO_UPDATE_CATALOG = "Catalog update Failed!";
        private const string STR_FTP_ERROR = "FTP error!";
        //*************
        private const string STR_FAILED_FTP_TRANSFER_FRM1 = "Failed to download fileID={0}";
        private const string STR_WAIT_FOR_FLASH_TO_BE_ERASED = "Erasing device memory....";
        private const string STR_ERROR_NOT_REACH_OR_FILE_SYSTEM_CORRUPTED = "Device not reachable or Currupted file system";

        /// <summary>
        /// Catalog list file that updateCatalog looks for next to the APD file or in its LON
        /// subfolder.
        /// </summary>
        private const string FILENAME_FILES_LST = "files.lst";

        /// <summary>
        /// Set once in the constructor; decides whether downloadSequence calls updateCatalog after
        /// the device restarts.
        /// </summary>
        private bool bAutoUpdateCatalog;
        /// <summary>
        /// Profile built from the APD by parseAPDFile and handed to lonStructuresBuilder.
        /// </summary>
        NetworkProfile netProfile;

        /// <summary>
        /// Runs downloadSequence; it is created with mode None, and download() sets the actual mode
        /// before each run.
        /// </summary>
        LongBlockingOperationHelper longDownload;
        /// <summary>
        /// Builds and caches the file images. parseAPDFile feeds it, and _invalidateBytesArray
        /// clears its cache before each download.
        /// </summary>
        MDLonStructuresBuilder lonStructuresBuilder;

        public MDApplicationDownloader(bool autoUpdateCatalog) {
            longDownload = new LongBlockingOperationHelper(LongOperationExecutionMode.None);
            lonStructuresBuilder = new MDLonStructuresBuilder();
            bAutoUpdateCatalog = autoUpdateCatalog;
            

        }

        /// <summary>
        /// Builds the per-device service pin file path in a fixed subfolder of the current user's
        /// application data folder, named after the neuron ID; e.g. neuron ID "0A1B" gives
        /// ServicePin_0A1B.txt. The folder is not created here.
        /// </summary>
        private string pGetServicePinFileName()
        {
            string neuronID = device.neuronID;
            System.Environment.SpecialFolder spFolder = System.Environment.SpecialFolder.ApplicationData;

            string tmpPath = System.Environment.GetFolderPath(spFolder);
            string folder1 = Path.Combine(tmpPath, "CommGalvoZoExpress");

            string strSP_File = "ServicePin_" + neuronID + ".txt";
            return Path.Combine(folder1, strSP_File);
        }

        /// <summary>
        /// Spins every 50 ms until the lock file can be created with no sharing. That shuts out
        /// every other opener, across processes too, until the returned stream is closed. A missing
        /// folder is created first; an I/O failure is retried with no limit.
        /// </summary>
        private FileStream pBlockingLockFile(string strLockFile)
        {
            FileStream fOut = null;
            bool bExit = false;
            // CreateDirectory does nothing when the folder already exists, so running it on every
            // call is harmless.
            Directory.CreateDirectory(Path.GetDirectoryName(strLockFile));
            while (!bExit) {
                try {
                    // FileMode.Create truncates the lock file; only the exclusive open matters,
                    // not the content.
                    fOut = File.Open(strLockFile, FileMode.Create, FileAccess.Write, FileShare.None);
                    bExit = true;
                } catch (IOException) { bExit = false; Thread.Sleep(50); }
            }
            return fOut;
        }

        private void pDelay()
        {
        }

        /// <summary>
        /// Runs every step in order on a cloned device handle and turns the outcome into a
        /// LongOperationResult instead of throwing. A DownloadException with reason -1 gives
        /// communicationError, and any other exception gives applicationError. A set abort flag
        /// replaces either with ABORTED. After that, a failed ping turns any result into
        /// readDBfromDeviceError, and the clone is disposed.
        /// </summary>
        private LongOperationResult downloadSequence(LongOperationProgressUpdate progrListener) {
            string servicePinFile=pGetServicePinFileName();
            string servicePinLockFile = servicePinFile + ".lck";

            // Deletes any old service pin file while holding the lock, so the wait loop after the
            // application write only finds a file created after this point.
            FileStream fLock=pBlockingLockFile(servicePinLockFile);
            File.Delete(pGetServicePinFileName());
            fLock.Close(); fLock.Dispose();

            LongOperationResult rc = LongOperationResult.unknown;
            progrUpdate(progrListener, 0, STR_DOWNLOAD_INITIALIZE);

            // Reset for each run; abort() may set it from another thread while the steps run.
            _bAbort = false;
            // Every step uses this new LoomNetworkDevice for the same neuron ID instead of the
            // shared device; abort() reaches it through _clonedDevice.
            _clonedDevice = new LoomNetworkDevice(device.neuronID);
            System.Diagnostics.Trace.WriteLine("Starting download using a cloned loom from thread=" + System.Threading.Thread.CurrentThread.GetHashCode());

            bool changeOfControlProgID=false;

            try {
                progrUpdate(progrListener, 3, STR_LOAD_APD_FILE);
                // Must come first, because it fills appDBBytes and the builder's profile, which
                // every later step reads.
                parseAPDFile();

                progrUpdate(progrListener, 6, STR_CREATE_LON_CONFIG_DB);
                // Only writes a helper file next to the APD; no device traffic happens yet.
                createLonconfigurationDB();

                progrUpdate(progrListener, 7, STR_CHANGE_DEVICE_STATUS);
                goToOnlineStatus(_clonedDevice);

                progrUpdate(progrListener, 10, STR_EXPLORE_DEVICE);
                exploreIfRequired(_clonedDevice);

                progrUpdate(progrListener, 12, STR_LOADING_DEVICE_PROP);
                // verify that it's possible to write the SNVT Desc:
                // BE carefull: a hasty writing could corrupt the flash filesystem  and require a firmware download
                progrUpdate(progrListener, 14, STR_VERIFY_CONDITION);

                // Size limits are checked before any file is written, so an oversized image fails
                // with no writes to the device.
                verifyConditionsForDownload(_clonedDevice);

                // ---------------------	   
                progrUpdate(progrListener, 15, STR_DOWNLOAD_FILESIZE);
                // The sizes table is written first, with a random-access write to file ID 61439.
                downloadFileSizesInfo(_clonedDevice);

                pDelay();

                // Necessary for CPM
                progrUpdate(progrListener, 18, STR_WAIT_FOR_FLASH_TO_BE_ERASED);
                // This step is a fixed 30 s sleep (see waitFlashErasing); the device is not
                // polled.
                waitFlashErasing(_clonedDevice);
                pDelay();

                progrUpdate(progrListener, 20, STR_DOWNLOAD_SCPT2);
                // SCPT2 is written before SCPT1, and both are written before the NV config, SISD
                // and application files.
                downloadSCPT2(_clonedDevice);
                pDelay();

                progrUpdate(progrListener, 25, STR_DOWNLOAD_SCPT1);
                downloadSCPT1(_clonedDevice);
                pDelay();

                progrUpdate(progrListener, 38, STR_WRITE_NV_CONFIG_STRUCT);
                downloadNVConfigTable(_clonedDevice);
                pDelay();

                progrUpdate(progrListener, 50, STR_WRITE_SISD_INFO);
                writeSISDInfo(_clonedDevice);
                pDelay();

                // Download Application DB     			
                progrUpdate(progrListener, 60, STR_DOWNLOAD_APP_DB);
                downloadAPDFile(_clonedDevice);
                pDelay();

                changeOfControlProgID = true;
                progrUpdate(progrListener, 85, STR_WAIT_FOR_DEVICE_START_UP);
                // Fixed 5 s pause before the service pin file is polled.
                System.Threading.Thread.Sleep(5000);

                // Wait for the service pin file to become stale
                StreamReader sr = null;
                // Waits until the service pin file exists and its first line is either empty or a
                // time more than 5 s old. A line that fails to parse leaves DateTime.MinValue,
                // which also ends the wait. There is no timeout, so unless the operation is aborted,
                // a file that never reappears blocks here.
                bool bWait = true;
                while (bWait) {
                    if (_bAbort)
                        throw new DownloadException(-1, STR_WAIT_FOR_DEVICE_START_UP);
                    // Each check takes the lock file, so reading never overlaps anyone else
                    // holding the same lock.
                    fLock = pBlockingLockFile(servicePinLockFile);
                    if (File.Exists(servicePinFile)) {
                        sr = File.OpenText(servicePinFile);
                        string str = sr.ReadLine();
                        sr.Close(); sr.Dispose();
                        fLock.Close(); fLock.Dispose();
                        if (str == null) { bWait = false; break; }
                        DateTime result;
                        DateTime.TryParse(str, out result);
                        // E.g. a first line that is 3 s old keeps the loop waiting; one that is 6
                        // s old ends it.
                        TimeSpan ts = DateTime.Now - result;
                        if (ts.TotalSeconds > 5) { bWait = false; break; }
                        Thread.Sleep(1000);
                    } else {
                        fLock.Close(); fLock.Dispose();

                        Thread.Sleep(1000);
                    }
                }
            
                // Online, reset, then online again. Each goToOnlineStatus call throws with reason
                // -1 after five failed cycles.
                progrUpdate(progrListener, 90, STR_CHANGE_DEVICE_STATUS);
                // Go to online
                goToOnlineStatus(_clonedDevice);

                _clonedDevice.reset();
                goToOnlineStatus(_clonedDevice);

                // Update the catalog if any commissionig file is found in the same folder
                if (bAutoUpdateCatalog) {
                    progrUpdate(progrListener, 92, STR_UPDATE_CATALOG);
                    // A catalog failure is only reported as progress and does not fail the
                    // download.
                    try {
                        updateCatalog();
                    } catch { progrUpdate(progrListener, 94, STR_FAILED_TO_UPDATE_CATALOG); }
                }

                progrUpdate(progrListener, 95, STR_RELOAD_DEVICE_PROFILE);
                _clonedDevice.reloadProfile();

                goToOnlineStatus(_clonedDevice);

                // After the reload the device must report exactly 8 files. Any other count is
                // treated as a corrupted file system and, through reason -1, ends as
                // communicationError.
                if (_clonedDevice.filesCount != 8)
                    throw new DownloadException(-1, STR_FILE_SYSTEM_CORRUPTED);

                changeOfControlProgID = false;
                rc = LongOperationResult.SUCCESS;
            } catch (DownloadException e) {
                Trace.WriteLine(e.StackTrace);
                progrUpdate(progrListener, 0, STR_DOWNLOAD_FAILED + e.Message);
                if (e.reason == -1)
                    rc = LongOperationResult.communicationError;
                else
                    rc = LongOperationResult.applicationError;
            } catch(Exception e) {
                Trace.WriteLine(e.StackTrace);
                // Any other exception, including XML or file errors from parseAPDFile, becomes
                // applicationError.
                progrUpdate(progrListener, 0, STR_DOWNLOAD_FAILED + e.Message);
                rc = LongOperationResult.applicationError;
            }

            // An abort overrides whatever the try block produced, including SUCCESS.
            if (_bAbort)
                rc = LongOperationResult.ABORTED;

            switch (rc) {
                case LongOperationResult.SUCCESS:
                    try {
                        if (changeOfControlProgID)
                            _clonedDevice.reloadProfile();
                        progrUpdate(progrListener, 100, STR_DOWNLOAD_COMPLETED);
                    } catch (Exception) {
                        rc = LongOperationResult.communicationError;
                    }
                    break;
                case LongOperationResult.ABORTED:
                    System.Diagnostics.Trace.WriteLine("operation aborted");
                    break;
                // For any other failure the device is brought online and its profile reloaded. If
                // that works, the result becomes deviceError, replacing the earlier error kind.
                default:
                    // and try to reload the profile
                    try {
                        goToOnlineStatus(_clonedDevice);
                        _clonedDevice.reloadProfile();
                        rc = LongOperationResult.deviceError;
                    } catch (Exception) {
                        // the device is left in a bad status, neither offline neither online so you need to download the firmware
                        System.Windows.Forms.MessageBox.Show("The download left the device in a bad status!!\nTry again or download the gateway firmware");
                        rc = LongOperationResult.communicationError;
                    }
                    break;
            }

            // Runs for every outcome: a device that no longer answers is removed, and the result
            // becomes readDBfromDeviceError, even after SUCCESS or ABORTED.
            if (!_clonedDevice.ping()) {
                _clonedDevice.removeDevice();
                rc = LongOperationResult.readDBfromDeviceError;
            }

            // Clearing the field makes a later abort() report operationDone.
            _clonedDevice.Dispose();
            _clonedDevice = null;
            if (rc == LongOperationResult.SUCCESS) {
                System.Windows.Forms.MessageBox.Show("To show correctly the CPs it's necessary to close and reopen this plug-in.", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
        
            return rc;
        }

        /// <summary>
        /// Non-null only while downloadSequence runs; abort() reads it from another thread.
        /// </summary>
        LoomNetworkDevice _clonedDevice;

        /// <summary>
        /// Reads the field once into a local, so the null check and the abort call use the same
        /// object even if downloadSequence clears the field in between. With no download running it
        /// returns operationDone.
        /// </summary>
        public LongOperationAbortResult abort() {
            LoomNetworkDevice clonedDev = _clonedDevice;
            if (clonedDev != null) {
                _bAbort = true;
                return clonedDev.abort();
            } else
                return LongOperationAbortResult.operationDone;
        }

        /// <summary>
        /// Set by abort(), checked inside the service pin wait loop and again after the try block.
        /// </summary>
        bool _bAbort;
        //*****************************
        LongOperationResult ILongOperation.operationStatus {
            get { return base.operationStatus; }
        }
        //*******************************
        event LongOperationProgressUpdate ILongOperation.progress {
            add { base.progress += value; }
            remove { base.progress -= value; }
        }
        //********************
        event LongOperationExecutionResult ILongOperation.result {
            add { base.result += value; }
            remove { base.result -= value; }
        }
        //********************

        LoomNetworkDevice IApplicationDownloader.networkDevice {
            set { base.networkDevice = value; }
        }
        string IApplicationDownloader.applicationFileName {
            get { return base.applicationFileName; }
            set { base.applicationFileName = value; }
        }

        bool IApplicationDownloader.BlockingDownload {
            get { return base.BlockingDownload; }
            set { base.BlockingDownload = value; }
        }

        /// <summary>
        /// Clears the cached images, loads the APD through the base class, then runs
        /// downloadSequence blocking or on a new thread depending on BlockingDownload. In
        /// asynchronous mode the base class's longDownloadAsynchresult receives the result, and
        /// _progress stays attached. An APD that fails to load gives applicationError without any
        /// contact with the device.
        /// </summary>
        public LonPlugInOperationStatus download() {
            _invalidateBytesArray();

            LongOperationResult longOpResult;
            LongOperationExecutionMode execMode;
            if (BlockingDownload == true)
                execMode = LongOperationExecutionMode.None;
            else
                execMode = LongOperationExecutionMode.AsynchronousOnNewThread;

            bool bSuccess = base.loadAPD(base.applicationFileName);
            if (bSuccess) {
                longDownload.setFiringMode(execMode);
                longDownload.progress += _progress;
                if (!BlockingDownload) {
                    longDownload.result += new LongOperationExecutionResult(base.longDownloadAsynchresult);
                }

                longOpResult = longDownload.execute(new LongOperation(downloadSequence));
                if (BlockingDownload) {
                    longDownload.progress -= _progress;
                }
                // Cached device data is invalidated as soon as execute returns.
                device.invalidateCachedData();
            } else
                longOpResult = LongOperationResult.applicationError;

            LonPlugInOperationStatus rc = base.convertLongOperationResult2LonPlugInOperationResult(longOpResult);
            return rc;
        }

        /// <summary>
        /// Throws a DownloadException with reason -1 for the first image over its limit. The limits
        /// are: application 983040, SCPT1 4096, SCPT2 15360 (the non-_nl form), NV config 2048 and
        /// SISD 15433 bytes. The builder caches each image, so reading it twice per check does not
        /// rebuild it.
        /// </summary>
        private void verifyConditionsForDownload(LoomNetworkDevice targetDev) {
            string strErrMsg ;
            // check the application size
            if (appDBBytes.Length > MAX_APPLICATION_SIZE) {
                strErrMsg = string.Format("The application DB is bigger than the maximum allowed for this device (max={0}, current={1}", MAX_APPLICATION_SIZE, appDBBytes.Length);
                throw new DownloadException(-1, strErrMsg);
            }

            // check the SCPT1 size
            if (lonStructuresBuilder.getSCPT1ByteStream().Length > 4096) {
                strErrMsg = string.Format("The SCPT1 file is bigger than the maximum allowed for this device (max={0}, current={1}", 4096, lonStructuresBuilder.getSCPT1ByteStream().Length);
                throw new DownloadException(-1, strErrMsg);
            }

            if (lonStructuresBuilder.getSCPT2ByteStream(false).Length > 15360) {
                strErrMsg = string.Format("The SCPT2 file is bigger than the maximum allowed for this device (max={0}, current={1}", 15360, lonStructuresBuilder.getSCPT2ByteStream(false).Length);
                throw new DownloadException(-1, strErrMsg);
            }

            if (lonStructuresBuilder.getNVConfigByteStream().Length > 2048) {
                strErrMsg = string.Format("The NV config file is bigger than the maximum allowed for this device (max={0}, current={1}", 2048, lonStructuresBuilder.getNVConfigByteStream().Length);
                throw new DownloadException(-1, strErrMsg);
            }

            if (lonStructuresBuilder.getSISDByteStream().Length > 15433) {
                strErrMsg = string.Format("The SISD file is bigger than the maximum allowed for this device (max={0}, current={1}", 15433, lonStructuresBuilder.getSISDByteStream().Length);
                throw new DownloadException(-1, strErrMsg);
            }
        }

        /// <summary>
        /// Switches offline and then online, waits 2 s and reads the node status; a node state
        /// value of 4 ends the loop. Up to five cycles are tried, about 10 s of sleeping, before
        /// throwing with reason -1. A null status counts as a failed try.
        /// </summary>
        private void goToOnlineStatus(LoomNetworkDevice targetDev) {
            bool bExit = false;
            int nRetries = MAX_CHANGE_STATUS_RETRIES;
            while (!bExit) {
                targetDev.setOperatingMode(LonNodeMode.nmOffline);
                targetDev.setOperatingMode(LonNodeMode.nmOnline);
                Thread.Sleep(2000);
                LonNodeStatus nodeStatus = targetDev.getNodeStatus();
                if (nodeStatus != null && nodeStatus.nodeState == 4)
                    bExit = true;
                else {
                    nRetries--;
                    if (nRetries == 0)
                        throw new DownloadException(-1, "Failed to go to Online status");
                }
            }
        }

        /// <summary>
        /// Reloads the profile only for a device not yet explored; a failed reload throws with
        /// reason -1.
        /// </summary>
        private void exploreIfRequired(LoomNetworkDevice targetDev) {
            if (targetDev.isExplored)
                return ;

            bool bRes = targetDev.reloadProfile();
            if(!bRes)
                throw new DownloadException(-1, "The device cannot be explored: profile corrupted");
        }

        /// <summary>
        /// Loads the APD XML and deconverts it when its Tool text does not start with "FXBuilder
        /// 3". It then extracts the application bytes and network profile and hands both to the
        /// builder, whose setters each clear its cache.
        /// </summary>
        private void parseAPDFile() {
            // Load APD file
            XmlDocument apdXML = new XmlDocument();
            apdXML.Load(applicationFileName);

            XmlElement rootEl = apdXML.DocumentElement;

            // Check the tool that generate the APD file
            XmlNode tool = apdXML.SelectSingleNode("Configuration/Tool");
            // Only tool text starting with "FXBuilder 3" is used as is. Anything else is
            // deconverted first, using SNVTs.xml from the folder of the executable. A file without
            // Configuration/Tool makes SelectSingleNode return null, and this access then throws.
            if (tool.InnerText.IndexOf("FXBuilder 3") != 0) {
                // de-convert the application 
                System.IO.FileInfo execAssembly = new System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath);
                string execDir = execAssembly.Directory.FullName;

                // The deconverter uses an AppDeconverter folder and reads SNVTs.xml, both under
                // the executable's folder.
                string tmpdir = System.IO.Path.Combine(execDir, "AppDeconverter");
                string pathSNVTS = System.IO.Path.Combine(execDir, @"DataBase\Types\SNVTs.xml");

                rootEl = JALBERIO.FX.AppDeconverter.Engine.Deconvert(applicationFileName, pathSNVTS, tmpdir);
                // debug dump of the deconverted APD
                if (System.IO.File.Exists("C:\\DEBUG.txt")) {
                    XmlDocument newDoc = new XmlDocument();
                    newDoc.LoadXml(rootEl.OuterXml);
                    newDoc.Save(@"C:\deconv.xml");
                    System.Windows.Forms.MessageBox.Show("The deconverted APD is in C:\\deconv.xml");
                }
            }

            retrieveAppDB( rootEl);
            netProfile = createNetProfile(rootEl);
            // Pass to the byteStream builder the network profile and the app byte stream
            lonStructuresBuilder.networkProfile = netProfile;
            lonStructuresBuilder.ApplicationByteStream = appDBBytes;
        }

        /// <summary>
        /// Writes the builder's _nl SCPT2 stream as raw bytes to the APD path plus ".jlf",
        /// overwriting any earlier file; the StreamWriter is used only for its underlying stream.
        /// </summary>
        private void createLonconfigurationDB() {
            byte[] buffer = lonStructuresBuilder.getDownloadThroughN2HelperBytesStream();

            StreamWriter s = new StreamWriter(applicationFileName + ".jlf");
            BinaryWriter b = new BinaryWriter(s.BaseStream);
            b.Write(buffer);
            b.Flush();
            b.Close();
        }
        /// <summary>
        /// Writes the 32-byte sizes table to file ID 61439. A cancelled write returns -1, which
        /// fails the length check and throws with reason -1.
        /// </summary>
        private void downloadFileSizesInfo(LoomNetworkDevice targetDev) {
            byte[] data = lonStructuresBuilder.getFileSizesByteStream();
            int writtenBytes = downloadFileRandom(targetDev, 61439, data, 0);

            if (writtenBytes != data.Length)
                throw new DownloadException(-1, "Failed to download FILE_SIZES_INFO file written " + writtenBytes + " instead of " + data.Length + " bytes");
        }

        /// <summary>
        /// Waits a fixed 30 s without querying the device.
        /// </summary>
        private void waitFlashErasing(LoomNetworkDevice targetDev) {
            System.Threading.Thread.Sleep(30000);
        }

        /// <summary>
        /// SCPT1 goes to file ID 1; a cancelled write (-1) fails the length check and throws with
        /// reason -1.
        /// </summary>
        private void downloadSCPT1(LoomNetworkDevice targetDev) {
            byte[] data = lonStructuresBuilder.getSCPT1ByteStream();
            int writtenBytes = downloadFile(targetDev, 1, data);

            if (writtenBytes != data.Length)
                throw new DownloadException(-1, "Failed to download SCPT1 file written " + writtenBytes + " instead of " + data.Length + " bytes");
        }
        /// <summary>
        /// SCPT2 in its non-_nl form goes to file ID 2, with the same length check.
        /// </summary>
        private void downloadSCPT2(LoomNetworkDevice targetDev) {
            byte[] data = lonStructuresBuilder.getSCPT2ByteStream(false);
            int writtenBytes = downloadFile(targetDev, 2, data);

            if (writtenBytes != data.Length)
                throw new DownloadException(-1, "Failed to download SCPT2 file written " + writtenBytes + " instead of " + data.Length + " bytes");
        }
        /// <summary>
        /// The decoded application DB goes to file ID 61438, with the same length check.
        /// </summary>
        private void downloadAPDFile(LoomNetworkDevice targetDev) {
            int writtenBytes = downloadFile(targetDev, 61438, appDBBytes);

            if (writtenBytes != appDBBytes.Length)
                throw new DownloadException(-1, "Failed to download Application written" + writtenBytes + " instead of " + appDBBytes.Length + " bytes");
        }
        /// <summary>
        /// Looks for files.lst beside the APD file first and then in its LON subfolder, and imports
        /// the first one found into the device's catalog path. E.g. for apps\x.apd it tries
        /// apps\files.lst and then apps\LON\files.lst.
        /// </summary>
        private void updateCatalog() {
            string path = Path.GetDirectoryName(applicationFileName);

            // search for files files.lst in the same directory of the APD or in subfolder "LON"
            string filename = Path.Combine(path, FILENAME_FILES_LST);
            if (!File.Exists(filename)) {
                filename = Path.Combine(Path.Combine(path, "LON"), FILENAME_FILES_LST);
            }
            if (File.Exists(filename)) {
                // convert the catalog if it is an AX file set
                NLX.Converter.ImportCatalog(filename, device.CatalogPath);
            } else {
                Trace.WriteLine("no commissioning files found on standard folders");
            }
        }

        /// <summary>
        /// The 2048-byte NV config block goes to file ID 61435.
        /// </summary>
        private void downloadNVConfigTable(LoomNetworkDevice targetDev) {
            byte[] buffer = lonStructuresBuilder.getNVConfigByteStream();
            int written = downloadFile(targetDev, 61435, buffer);

            if (written != buffer.Length)
                throw new DownloadException(-1, "Failed to download NVConfig files" + written + " instead of " + buffer.Length + " bytes");
        }

        /// <summary>
        /// The SISD table goes to file ID 61436.
        /// </summary>
        private void writeSISDInfo(LoomNetworkDevice targetDev) {
            byte[] buffer = lonStructuresBuilder.getSISDByteStream();
            int written = downloadFile(targetDev, 61436, buffer);

            if (written != buffer.Length)
                throw new DownloadException(-1, "Failed to write SNVTDescTable written " + written + "instead of " + buffer.Length);
        }
       
        /// <summary>
        /// Writes the whole buffer sequentially to the file ID and returns its length on success.
        /// On failure it shows a Retry/Cancel dialog: Retry repeats the full write and Cancel
        /// returns -1. The number of retries is not limited.
        /// </summary>
        private int downloadFile(LoomNetworkDevice targetDev, int fileID, byte[] data) {
            int writtenData;
            bool bRetry;
            LongOperationResult iRes;
            do {
                iRes = targetDev.blockingSequentialFTPWrite(fileID, data);
                if (iRes == LongOperationResult.SUCCESS) {
                    writtenData = data.Length;
                    bRetry = false;
                } else {
                    writtenData = -1;
                    string caption = STR_FTP_ERROR;
                    string message = string.Format(STR_FAILED_FTP_TRANSFER_FRM1, fileID);
                    System.Windows.Forms.DialogResult dlgRes = System.Windows.Forms.MessageBox.Show(message, caption, System.Windows.Forms.MessageBoxButtons.RetryCancel, System.Windows.Forms.MessageBoxIcon.Error);
                    if (dlgRes == System.Windows.Forms.DialogResult.Retry)
                        bRetry = true;
                    else
                        bRetry = false;
                }
            } while (bRetry);
            return writtenData;
        }

        /// <summary>
        /// Same Retry/Cancel behaviour as downloadFile, but with a random-access write starting at
        /// position 0.
        /// </summary>
        private int downloadFileRandom(LoomNetworkDevice targetDev, int fileID, byte[] data, int offset) {
            int writtenData;
            bool bRetry;
            LongOperationResult iRes;
            do {
                iRes = targetDev.blockingRandomFTPWrite(fileID, 0, data);
                if (iRes == LongOperationResult.SUCCESS) {
                    writtenData = data.Length;
                    bRetry = false;
                } else {
                    writtenData = -1;
                    string caption = STR_FTP_ERROR;
                    string message = string.Format(STR_FAILED_FTP_TRANSFER_FRM1, fileID);
                    System.Windows.Forms.DialogResult dlgRes = System.Windows.Forms.MessageBox.Show(message, caption, System.Windows.Forms.MessageBoxButtons.RetryCancel, System.Windows.Forms.MessageBoxIcon.Error);
                    if (dlgRes == System.Windows.Forms.DialogResult.Retry)
                        bRetry = true;
                    else
                        bRetry = false;
                }
            } while (bRetry);
            return writtenData;
        }


        /// <summary>
        /// Takes the first child element named Export and joins the inner text of all its children
        /// into one ASCII hex string, which is then decoded to bytes. A missing Export element
        /// throws a plain Exception, which downloadSequence reports as applicationError. The
        /// foreach casts every child to XmlElement, so any other node type among them throws
        /// InvalidCastException.
        /// </summary>
        private void retrieveAppDB(XmlElement rootEl) {
            XmlElement exportElement = null;
            foreach (XmlElement elToParse in rootEl.ChildNodes) {
                if (elToParse.Name == "Export") {
                    exportElement = elToParse;
                    break;
                }
            }
            if (exportElement == null)
                throw new Exception("Invalid APD file");

            string dbFile = "";
            foreach (XmlElement el in exportElement.ChildNodes) {
                dbFile += el.InnerText;
            }

            // convert the string into the byetes array
            appDBBytes = AsciiByteConverter.convertAsciiHex2Bytes(dbFile);
        }

        /// <summary>
        /// Clears both the builder cache and appDBBytes, so the next download rebuilds everything
        /// from the APD.
        /// </summary>
        private void _invalidateBytesArray() {
            lonStructuresBuilder.clearCachedData();
            appDBBytes = null;
        }

    }

}
