/*
 * Reads a device's application ID, profile ID, customer ID and file-system description, then hands
 * them to subscribers in one OperationIDsEventArgs. Begin uploads the application record first.
 * Only when that record answers does it read the board record and, if the device supports the
 * FileSystem service, the file-system info, which is also stored on the FxDevice. A device that
 * seems unreachable is reported through DeviceOfflineEvent; other failures only through a false
 * return.
 */
using System;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class UpdateDeviceIDsProcedure : IUpdateDeviceIDsProcedure
    {
        #region CONSTANTS
        /// <summary>
        /// Bytes 8 and 9 of this record hold the customer ID.
        /// </summary>
        const ushort BOARD_ID = 65534;
        const int CUSTOMER_ID_STARTPOS = 8;

        /// <summary>
        /// Bytes 8–11 of this record hold the application ID and bytes 12–19 the profile ID.
        /// </summary>
        const ushort APPLICATION_ID_RECNUM = 65535;
        const int APPLICATION_SIZE_STARTPOS = 0;
        const int APPLICATION_ID_STARTPOS = 8;
        const int APPLICATION_ID_SIZE = 4;

        const int PROFILE_ID_STARTPOS = 12;
        const int PROFILE_ID_SIZE = 8;
        #endregion
        #region PUBLIC_CLASSES
        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;
        #endregion
        #region PUBLIC METHODS
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool workResult = false;

            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }


            bool bIsOfflineDetected = false;
            UpdateDeviceIDsProcedureParms EventParam = (UpdateDeviceIDsProcedureParms)e.Argument;

            try
            {
                UInt32 _application_id = 0;
                UInt16 _customer_id = 0;
                byte[] _profile_id = new byte[8];

                FxDevice FxDev = EventParam.Device;

                byte[] RawData;

                RawData = FxDev.N2NetworkDevice.UploadRecord(APPLICATION_ID_RECNUM);
                if (RawData != null)
                {
                    // Big-endian: bytes 01 02 03 04 give 0x01020304, formatted with X8 so leading
                    // zeros are kept.
                    _application_id = (UInt32)((RawData[APPLICATION_ID_STARTPOS] * 16777216)+(RawData[APPLICATION_ID_STARTPOS+1] * 65536)+(RawData[APPLICATION_ID_STARTPOS+2] * 256)+ RawData[APPLICATION_ID_STARTPOS+3]);

                    for (int i = 0; i < PROFILE_ID_SIZE; i++)
                        _profile_id[i] = RawData[PROFILE_ID_STARTPOS + i];

                    RawData = FxDev.N2NetworkDevice.UploadRecord(BOARD_ID);
                    if (RawData != null)
                        _customer_id = (ushort)((RawData[CUSTOMER_ID_STARTPOS] * 256)+ RawData[CUSTOMER_ID_STARTPOS +1]);

                    JalberioFileSystemInfo info = null;

                    if (Utils.IsServiceSupported(FxDev.N2NetworkDevice.SupportedOperation, eServicesList.FileSystem))
                        NetworkUtils.GetFileSystem(FxDev.N2NetworkDevice, ref info);

                    // Called even when the service is unsupported, in which case info is still
                    // null.
                    FxDev.SetFileSystem(info);

                    OperationIDsEventArgs operationIDEventArgs = new OperationIDsEventArgs(ProcedureType.UpdateIDs, "0x" + _application_id.ToString("X8"),
                                                                                                                   "0x" + Utils.ByteArrayToString(_profile_id), 
                                                                                                                   _customer_id,
                                                                                                                   info);
                    DataReceivedEvent(this, operationIDEventArgs);

                    workResult = true;
                }
                else
                {
                    // A null application record is treated as the device not answering.
                    bIsOfflineDetected = true;
                }
            }
            catch(JALBERIO.FXCommProN2.Server.N2Exception ex)
            {
                // A NACK means the device answered and refused, so only other N2Exceptions count
                // as offline.
                if (ex.IS_NackCode == false)
                    bIsOfflineDetected = true;
            }
            catch 
            {
                // do nothing...
            }

            if (bIsOfflineDetected == true)
                DeviceOfflineEvent(this);
            
            // True only once the event was raised; any other exception, including a record too
            // short for the offsets above, ends here as false without an offline event.
            return workResult;
        }

        /// <summary>
        /// Begin checks cancellation only before its first read, so there is nothing to stop here.
        /// </summary>
        public void Cancel()
        {
        }
        #endregion
    }
}
