/*
 * Builds a firmware-download object for a networked device by choosing a fixed list of commands
 * that matches the device family. The caller uses one of three static entry points: one for
 * display firmware (MUI2/MUI3) and two overloads for main firmware, one of which reads the family
 * from the device first. Each private builder creates a new FxFwDownload, passes the same progress
 * callback, status callback and device to every command, and adds the commands in order. Before
 * building, required kernel or calibration files are checked on disk. The display path throws when
 * a file is missing, while the main path reports it through out flags and returns null. The class
 * holds no state, so calls do not depend on one another.
 */
using System;
using System.IO;

namespace JALBERIO.FXCommProN2.Client.Firmware
{
    /// <summary>
    /// Stateless static factory. Every public method returns a new IFxFwDownload, returns null, or
    /// throws an FxFwException; nothing is cached between calls.
    /// </summary>
    public class FxFwDownloadDirector
    {
        /// <summary>
        /// Picks the display-firmware sequence from deviceFamily. MUI2 needs a kernel file whose
        /// path comes from FwUtils. MUI3 needs no kernel file and uses a download speed from
        /// FwUtils instead. Any other family throws ProcedureNotAvailable, so this method never
        /// falls back to the main-firmware builders.
        /// </summary>
        public static IFxFwDownload CreateFwDisplayDownload(eFwDeviceFamily deviceFamily, FxFwDownloadDelegatePercent pctCallback,  FxFwDownloadDelegateStatus statusCallback, Server.Interfaces.IN2NetworkDevice networkDevice, string firmwareFile)
        {
            IFxFwDownload fwDispDwnld = null;

            string kernelFile;
            eFwBaudRate speed;

            switch (deviceFamily)
	        {
                case eFwDeviceFamily.eFX_Family_MUI2:
                    kernelFile = FwUtils.FwDisplayKernelAllFile(deviceFamily);
                    // If the configured kernel path is empty or only whitespace, no builder runs,
                    // fwDispDwnld stays null and null is returned without an exception, so callers
                    // must handle a null result for MUI2.
                    if (kernelFile.Trim() != string.Empty)
                    {
                        // A non-blank path that is not on disk is reported by throwing
                        // MissingKernelFile, unlike _CreateFwDownload, which sets an out flag
                        // instead.
                        if (File.Exists(kernelFile))
                        {
                            fwDispDwnld = _CreateMui2FwUpgrade(pctCallback, statusCallback, networkDevice, kernelFile, firmwareFile);
                        }
                        else
                        {
                            throw new FxFwException(eFxFwExceptionType.MissingKernelFile);
                        }
                    }
                    break;

                case eFwDeviceFamily.eFX_Family_MUI3:
                    // For MUI3 the speed from FwUtils reaches only the MUI3 erase command; the
                    // firmware file is not checked for existence here.
                    speed = FwUtils.FwDisplayDownloadSpeed(deviceFamily);
                    fwDispDwnld = _CreateMui3FwUpgrade(pctCallback, statusCallback, networkDevice, firmwareFile, speed);
                    break;
                default :
                    throw new FxFwException(eFxFwExceptionType.ProcedureNotAvailable);
    	    }

            return fwDispDwnld;
        }

        /// <summary>
        /// Use this overload when the caller already knows the family; it skips reading it from the
        /// device and otherwise behaves like the overload below.
        /// </summary>
        public static IFxFwDownload CreateFwDownload(eFwDeviceFamily deviceFamily, FxFwDownloadDelegatePercent pctCallback,
            FxFwDownloadDelegateStatus opCallback, Server.Interfaces.IN2NetworkDevice networkDevice, string firmwareFile, bool bootProtected,
            out bool KernelMissing, out bool DisplayCalMissing)
        {
            return _CreateFwDownload(deviceFamily, pctCallback, opCallback, networkDevice, firmwareFile, bootProtected, out KernelMissing, out DisplayCalMissing);
        }

        /// <summary>
        /// Asks the device for its family through FwUtils.ReadDeviceFamily, then builds exactly as
        /// the other overload would with that family.
        /// </summary>
        public static IFxFwDownload CreateFwDownload(FxFwDownloadDelegatePercent pctCallback, FxFwDownloadDelegateStatus opCallback, Server.Interfaces.IN2NetworkDevice networkDevice, string firmwareFile,
            bool bootProtected, out bool KernelMissing, out bool DisplayCalMissing)
        {
            eFwDeviceFamily deviceFamily = FwUtils.ReadDeviceFamily(networkDevice);
            return _CreateFwDownload(deviceFamily, pctCallback, opCallback, networkDevice, firmwareFile, bootProtected, out KernelMissing, out DisplayCalMissing);
        }

        /// <summary>
        /// Chooses between two procedures. If the device reports the SeqFwDownload service, the
        /// family is ignored and the sequential sequence is built with no file checks. Otherwise
        /// the family decides which kernel or calibration files must exist and which builder runs.
        /// When a required file is missing, null is returned and the matching out flag is set. A
        /// family that neither switch lists also gives null, with both flags false, so callers must
        /// check the flags to tell the two null cases apart.
        /// </summary>
        private static IFxFwDownload _CreateFwDownload(eFwDeviceFamily deviceFamily, 
                                                    FxFwDownloadDelegatePercent pctCallback,
                                                    FxFwDownloadDelegateStatus opCallback,
                                                    Server.Interfaces.IN2NetworkDevice networkDevice,
                                                    string firmwareFile,
                                                    bool bootProtected,
                                                    out bool KernelMissing,
                                                    out bool DisplayCalMissing)
        {
            IFxFwDownload fwDnld = null;
            string kernelFile, kernelFileProtectedBoot, kernelFileAll;            
            string dispCalFile;
            eFwBaudRate speed = eFwBaudRate.e19200;
            bool resOK = true ;

            // Both out flags are set to false up front, so every return path leaves them false
            // unless a file check below fails.
            KernelMissing = false;
            DisplayCalMissing = false;
                        
            // Both kernel paths are resolved for every family, including ones that never use a
            // kernel file.
            kernelFileAll = FwUtils.FwKernelAllFile(deviceFamily);
            kernelFileProtectedBoot = FwUtils.FwKernelBootProtectedFile(deviceFamily);

            // Example: bootProtected = true selects the protected-boot kernel path, and that same
            // path is both checked on disk and passed to the kernel-mode builder.
            kernelFile = (bootProtected) ? kernelFileProtectedBoot : kernelFileAll;

            dispCalFile = FwUtils.FwDispCalFile(deviceFamily);
            
            // The speed is used only by the 05, 10, 15, 16, 16Plus, VMA and MD20 builders; 06, 07
            // and 14 take bootProtected instead, and the sequential builder takes neither.
            speed = FwUtils.FwDownloadSpeed(deviceFamily);

            // New Sequential FW download procedure
            if (Utils.IsServiceSupported(networkDevice.SupportedOperation, eServicesList.SeqFwDownload))
            {
                // The sequential path ignores the kernel file, calibration file, speed and
                // bootProtected. KernelMissing and DisplayCalMissing stay false even if those
                // files are absent.
                fwDnld = _CreateSequentialFwUpgrade(pctCallback, opCallback, networkDevice, firmwareFile);
            }
            else
            {

                // Old Firmware download procedure
                switch (deviceFamily)
                {
                    // Family 05 needs both the kernel and the display calibration file. The
                    // calibration file is checked only if the kernel exists, so at most one flag
                    // is set. Example: with both files missing, KernelMissing is true and
                    // DisplayCalMissing stays false.
                    case eFwDeviceFamily.eFX_Family_05:
                        resOK = File.Exists(kernelFile);
                        if (resOK == false)
                        {
                            KernelMissing = true;
                        }
                        else
                        {
                            resOK = File.Exists(dispCalFile);
                            if (resOK == false)
                            {
                                DisplayCalMissing = true;
                            }
                        }
                        break;

                    // These four families need only the kernel file; a missing display calibration
                    // file is never checked or reported for them.
                    case eFwDeviceFamily.eFX_Family_06:
                    case eFwDeviceFamily.eFX_Family_07:
                    case eFwDeviceFamily.eFX_Family_10:
                    case eFwDeviceFamily.eFX_Family_14:
                        resOK = File.Exists(kernelFile);
                        if (resOK == false)
                        {
                            KernelMissing = true;
                        }
                        break;
                }

                // resOK starts true and only the first switch can clear it. Families 15, 16,
                // 16Plus, VMA and MD20 are absent from that switch, so they reach their builders
                // without any file check.
                if (resOK)
                {
                    // A family that is not listed here, such as MUI2 or MUI3 arriving through this
                    // path, leaves fwDnld null while both out flags stay false.
                    switch (deviceFamily)
                    {
                        case eFwDeviceFamily.eFX_Family_05:
                            fwDnld = _CreateFx05FwUpgrade(pctCallback, opCallback, networkDevice, kernelFile, firmwareFile, dispCalFile, speed);
                            break;

                        case eFwDeviceFamily.eFX_Family_10:
                            fwDnld = _CreateFx10FwUpgrade(pctCallback, opCallback, networkDevice, kernelFile, firmwareFile, speed);
                            break;

                        case eFwDeviceFamily.eFX_Family_06:
                            // For 06, 07 and 14, bootProtected is used twice: once above to choose
                            // the kernel path, and again here to be forwarded to their
                            // code-download command.
                            fwDnld = _CreateFx06FwUpgrade(pctCallback, opCallback, networkDevice, kernelFile, firmwareFile, bootProtected);
                            break;

                        case eFwDeviceFamily.eFX_Family_07:
                            fwDnld = _CreateFx07FwUpgrade(pctCallback, opCallback, networkDevice, kernelFile, firmwareFile, bootProtected);
                            break;

                        case eFwDeviceFamily.eFX_Family_14:
                            fwDnld = _CreateFx14FwUpgrade(pctCallback, opCallback, networkDevice, kernelFile, firmwareFile, bootProtected);
                            break;

                        case eFwDeviceFamily.eFX_Family_15:
                            fwDnld = _CreateFx15FwUpgrade(pctCallback, opCallback, networkDevice, firmwareFile, speed);
                            break;
                        case eFwDeviceFamily.eFX_Family_16:
                            fwDnld = _CreateFx16FwUpgrade(pctCallback, opCallback, networkDevice, firmwareFile, speed);
                            break;
                        case eFwDeviceFamily.eFX_Family_16Plus:
                            fwDnld = _CreateFx16PFwUpgrade(pctCallback, opCallback, networkDevice, firmwareFile, speed);
                            break;
                        case eFwDeviceFamily.eFX_Family_VMA:
                            fwDnld = _CreateFxVMAFwUpgrade(pctCallback, opCallback, networkDevice, firmwareFile, speed);
                            break;
                        case eFwDeviceFamily.eFX_Family_MD20:
                            fwDnld = _CreateMD20FwUpgrade(pctCallback, opCallback, networkDevice, firmwareFile, speed);
                            break;
                    }
                }
            }
            return fwDnld;
        }

        /// <summary>
        /// Chooses between two command lists by the first element of the device's FwVersionStream.
        /// If the stream is non-empty and that element is below 1, it builds a direct-mode
        /// start/erase-all/download/reboot list. Otherwise, including an empty stream, it builds
        /// the sequential VMA start and download, wrapped by a device-calibration upload before
        /// them and a download after them. Example: a first element of 0 takes the direct-mode
        /// list; 2 or an empty stream takes the other.
        /// </summary>
        private static IFxFwDownload _CreateFxVMAFwUpgrade(FxFwDownloadDelegatePercent pctCallback,
                                                            FxFwDownloadDelegateStatus opCallback,
                                                            Server.Interfaces.IN2NetworkDevice networkDevice,
                                                            string filePath,
                                                            eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            // Writes the device's firmware version to the console each time this runs; the output
            // has no effect on which commands are chosen.
            Console.WriteLine(" --->" + networkDevice.FwVersion.ToString());
            
            if (networkDevice.FwVersionStream.Length > 0 && networkDevice.FwVersionStream[0] < 1)
            {
                       
                SubCommands.FwCommand cmd = new SubCommands.DirectModeCommands.DMCmdStart(pctCallback, opCallback, networkDevice, 2000);
                fwDnld.AddCommand(cmd);

                cmd = new SubCommands.DirectModeCommands.DMCmdEraseMemory(pctCallback, opCallback, networkDevice, 3000, baudRate, SubCommands.DirectModeCommands.DMCmdEraseMemory.eDMEraseMode.DMEraseAll);
                fwDnld.AddCommand(cmd);

                // The two extra flags (true, false) match the ones used by the Fx16Plus builder;
                // the other direct-mode builders use the shorter constructor.
                cmd = new SubCommands.DirectModeCommands.DMCmdDownloadCode(pctCallback, opCallback, networkDevice, 500, filePath, true, false);
                fwDnld.AddCommand(cmd);
            
                cmd = new SubCommands.DirectModeCommands.DMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
                fwDnld.AddCommand(cmd);
            }
            else //new Firmware
            {
                // Device calibration is read from the device before start and written back by the
                // last command, so the upload must stay ahead of the code download and the
                // write-back must stay last.
                SubCommands.FwCommand cmd = new SubCommands.DirectModeCommands.DMCmdUploadDevCal(pctCallback, opCallback, networkDevice);
                fwDnld.AddCommand(cmd);
                
                cmd = new SubCommands.SeqFwDwnldCommands.SDCmdFxVmaStart(pctCallback, opCallback, networkDevice, 2000);
                fwDnld.AddCommand(cmd);

                cmd = new SubCommands.SeqFwDwnldCommands.SDCmdFxVmaDownloadCode(pctCallback, opCallback, networkDevice, filePath, 3000);
                fwDnld.AddCommand(cmd);

                cmd = new SubCommands.DirectModeCommands.DMCmdDownloadDevCal(pctCallback, opCallback, networkDevice);
                fwDnld.AddCommand(cmd);

            }

            return fwDnld;
        }

        /// <summary>
        /// Kernel-mode sequence: special start, send the kernel file, erase at the given speed,
        /// send the firmware in 0x20-length records with the flag false, special reboot, then send
        /// the display calibration file. It is the only builder that is handed a
        /// display-calibration file path. The caller has already confirmed that both files exist.
        /// </summary>
        private static IFxFwDownload _CreateFx05FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                            FxFwDownloadDelegateStatus opCallback,
                                                            Server.Interfaces.IN2NetworkDevice networkDevice,
                                                            string kernelfilePath,
                                                            string filePath,
                                                            string dispCalPath,
                                                            eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.KernelModeCommands.KMCmdStartSpecial(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadKernel(pctCallback, opCallback, networkDevice, kernelfilePath);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdEraseMemory(pctCallback, opCallback, networkDevice, baudRate);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadCode(pctCallback, opCallback, networkDevice, filePath, false,
                                                                     SubCommands.KernelModeCommands.eFwRecordLength.eFWRecordLength_0x20);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdRebootSpecial(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadDispCal(pctCallback, opCallback, networkDevice, dispCalPath);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Same kernel-mode steps as the 05 builder, including the 0x20 record length and special
        /// reboot, but without the final display-calibration step.
        /// </summary>
        private static IFxFwDownload _CreateFx10FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                            FxFwDownloadDelegateStatus opCallback,
                                                            Server.Interfaces.IN2NetworkDevice networkDevice,
                                                            string kernelfilePath,
                                                            string filePath,
                                                            eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.KernelModeCommands.KMCmdStartSpecial(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadKernel(pctCallback, opCallback, networkDevice, kernelfilePath);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdEraseMemory(pctCallback, opCallback, networkDevice, baudRate);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadCode(pctCallback, opCallback, networkDevice, filePath, false,
                                                                     SubCommands.KernelModeCommands.eFwRecordLength.eFWRecordLength_0x20);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdRebootSpecial(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Direct-mode sequence bracketed by calibration. It reads display and device calibration,
        /// starts (the only builder here passing true to DMCmdStart), erases, downloads and
        /// reboots. It then writes display and device calibration back in the same order they were
        /// read. No calibration file is involved, unlike the 05 builder.
        /// </summary>
        private static IFxFwDownload _CreateFx15FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                        FxFwDownloadDelegateStatus opCallback,
                                                        Server.Interfaces.IN2NetworkDevice networkDevice, 
                                                        string filePath,
                                                        eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            
            SubCommands.FwCommand cmd = new SubCommands.DirectModeCommands.DMCmdUploadDisplayCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdUploadDevCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdStart(pctCallback, opCallback, networkDevice, 2000, true);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdEraseMemory(pctCallback, opCallback, networkDevice, 3000, baudRate);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadCode(pctCallback, opCallback, networkDevice, 500, filePath);
            fwDnld.AddCommand(cmd);
            
            cmd = new SubCommands.DirectModeCommands.DMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadDisplayCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadDevCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Three sequential-download commands: start, send the firmware file, reboot. This builder
        /// serves every family whose device reports SeqFwDownload.
        /// </summary>
        private static IFxFwDownload _CreateSequentialFwUpgrade(FxFwDownloadDelegatePercent pctCallback,
                                                        FxFwDownloadDelegateStatus opCallback,
                                                        Server.Interfaces.IN2NetworkDevice networkDevice,
                                                        string filePath)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.SeqFwDwnldCommands.SDCmdStart(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.SeqFwDwnldCommands.SDCmdDownloadCode(pctCallback, opCallback, networkDevice, filePath, 3000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.SeqFwDwnldCommands.SDCmdReboot(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Kernel-mode sequence for protected or full boot. It differs from the 05/10 builders in
        /// four ways: the kernel download gets an extra true argument, the intermediate erase takes
        /// no speed, the code uses 0x80-length records with bootProtection forwarded, and the
        /// reboot is the plain KMCmdReboot.
        /// </summary>
        private static IFxFwDownload _CreateFx06FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                        FxFwDownloadDelegateStatus opCallback,
                                                        Server.Interfaces.IN2NetworkDevice networkDevice,
                                                        string kernelfilePath,                                                        
                                                        string filePath,
                                                        bool bootProtection)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.KernelModeCommands.KMCmdStartSpecial(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);
            
            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadKernel(pctCallback, opCallback, networkDevice, kernelfilePath, true);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdEraseMemoryIntermediate(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadCode(pctCallback, opCallback, networkDevice, filePath, bootProtection,
                                                                     SubCommands.KernelModeCommands.eFwRecordLength.eFWRecordLength_0x80);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Builds the same command list as the 06 builder, so a change to one of these steps
        /// usually needs the same change here and in the 14 builder.
        /// </summary>
        private static IFxFwDownload _CreateFx07FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                        FxFwDownloadDelegateStatus opCallback,
                                                        Server.Interfaces.IN2NetworkDevice networkDevice,
                                                        string kernelfilePath,                                                        
                                                        string filePath,
                                                        bool bootProtection)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.KernelModeCommands.KMCmdStartSpecial(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);
            
            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadKernel(pctCallback, opCallback, networkDevice, kernelfilePath, true);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdEraseMemoryIntermediate(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadCode(pctCallback, opCallback, networkDevice, filePath, bootProtection,
                                                                     SubCommands.KernelModeCommands.eFwRecordLength.eFWRecordLength_0x80);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Same command list as the 06 and 07 builders.
        /// </summary>
        private static IFxFwDownload _CreateFx14FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                        FxFwDownloadDelegateStatus opCallback,
                                                        Server.Interfaces.IN2NetworkDevice networkDevice,
                                                        string kernelfilePath,                                                        
                                                        string filePath,
                                                        bool bootProtection)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.KernelModeCommands.KMCmdStartSpecial(pctCallback, opCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);
            
            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadKernel(pctCallback, opCallback, networkDevice, kernelfilePath, true);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdEraseMemoryIntermediate(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadCode(pctCallback, opCallback, networkDevice, filePath, bootProtection,
                                                                     SubCommands.KernelModeCommands.eFwRecordLength.eFWRecordLength_0x80);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// Direct-mode sequence for family 16. It reads device calibration, then runs start, erase
        /// with the default erase mode, download, reboot, and finally writes the calibration back.
        /// </summary>
        private static IFxFwDownload _CreateFx16FwUpgrade(FxFwDownloadDelegatePercent pctCallback,
                                                            FxFwDownloadDelegateStatus opCallback,
                                                            Server.Interfaces.IN2NetworkDevice networkDevice,
                                                            string filePath,
                                                            eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.DirectModeCommands.DMCmdUploadDevCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdStart(pctCallback, opCallback, networkDevice, 2000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdEraseMemory(pctCallback, opCallback, networkDevice, 3000, baudRate);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadCode(pctCallback, opCallback, networkDevice, 500, filePath);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadDevCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);
            
            return fwDnld;
        }

        /// <summary>
        /// Differs from the 16 builder only in the erase-all mode and the extra (true, false)
        /// download flags. These are the same settings as the VMA direct-mode list, plus the
        /// device-calibration read and write-back.
        /// </summary>
        private static IFxFwDownload _CreateFx16PFwUpgrade(FxFwDownloadDelegatePercent pctCallback,
                                                            FxFwDownloadDelegateStatus opCallback,
                                                            Server.Interfaces.IN2NetworkDevice networkDevice,
                                                            string filePath,
                                                            eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.DirectModeCommands.DMCmdUploadDevCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdStart(pctCallback, opCallback, networkDevice, 2000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdEraseMemory(pctCallback, opCallback, networkDevice,
                                                3000, baudRate, SubCommands.DirectModeCommands.DMCmdEraseMemory.eDMEraseMode.DMEraseAll);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadCode(pctCallback, opCallback, networkDevice, 500, filePath, true, false);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadDevCal(pctCallback, opCallback, networkDevice);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }


        /// <summary>
        /// Plain direct-mode sequence with no calibration read or write-back: start, erase at the
        /// given speed, download, reboot.
        /// </summary>
        private static IFxFwDownload _CreateMD20FwUpgrade(FxFwDownloadDelegatePercent pctCallback,
                                                            FxFwDownloadDelegateStatus opCallback,
                                                            Server.Interfaces.IN2NetworkDevice networkDevice,
                                                            string filePath,
                                                            eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.DirectModeCommands.DMCmdStart(pctCallback, opCallback, networkDevice, 2000);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdEraseMemory(pctCallback, opCallback, networkDevice, 3000, baudRate);
            fwDnld.AddCommand(cmd);
            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadCode(pctCallback, opCallback, networkDevice, 500, filePath);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdReboot(pctCallback, opCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }


        /// <summary>
        /// MUI2 display sequence. The start, kernel-download and reboot commands are MUI2-specific,
        /// while the erase and code-download steps reuse the kernel-mode commands with 0x20-length
        /// records. The kernel file has already been confirmed to exist by CreateFwDisplayDownload.
        /// </summary>
        private static IFxFwDownload _CreateMui2FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                        FxFwDownloadDelegateStatus statusCallback,
                                                        Server.Interfaces.IN2NetworkDevice networkDevice,
                                                        string fileKernel,
                                                        string fileFw)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.MUI2Commands.MUI2CmdStart(pctCallback, statusCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.MUI2Commands.MUI2CmdDownloadKernel(pctCallback, statusCallback, networkDevice, fileKernel);
            fwDnld.AddCommand(cmd);

            // The erase speed is fixed at e19200 rather than coming from FwUtils; the MUI2 display
            // path never looks up a speed.
            cmd = new SubCommands.KernelModeCommands.KMCmdEraseMemory(pctCallback, statusCallback, networkDevice, eFwBaudRate.e19200);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.KernelModeCommands.KMCmdDownloadCode(pctCallback, statusCallback, networkDevice, fileFw, false,
                                                                     SubCommands.KernelModeCommands.eFwRecordLength.eFWRecordLength_0x20);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.MUI2Commands.MUI2Reboot(pctCallback, statusCallback, networkDevice, 1000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }

        /// <summary>
        /// MUI3 display sequence: MUI3 start, MUI3 erase at the speed from FwUtils, the direct-mode
        /// code download, then MUI3 reboot. No kernel file is sent.
        /// </summary>
        private static IFxFwDownload _CreateMui3FwUpgrade(FxFwDownloadDelegatePercent pctCallback, 
                                                        FxFwDownloadDelegateStatus statusCallback, 
                                                        Server.Interfaces.IN2NetworkDevice networkDevice, 
                                                        string fileFw, 
                                                        eFwBaudRate baudRate)
        {
            IFxFwDownload fwDnld = new FxFwDownload();

            SubCommands.FwCommand cmd = new SubCommands.MUI3Commands.MUI3CmdStart(pctCallback, statusCallback, networkDevice, 100);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.MUI3Commands.MUI3CmdEraseMemory(pctCallback, statusCallback, networkDevice, 3000, baudRate);
            fwDnld.AddCommand(cmd);

            cmd = new SubCommands.DirectModeCommands.DMCmdDownloadCode(pctCallback, statusCallback, networkDevice, 500, fileFw);
            fwDnld.AddCommand(cmd);
                        
            cmd = new SubCommands.MUI3Commands.MUI3Reboot(pctCallback, statusCallback, networkDevice, 7000);
            fwDnld.AddCommand(cmd);

            return fwDnld;
        }
    }
}
