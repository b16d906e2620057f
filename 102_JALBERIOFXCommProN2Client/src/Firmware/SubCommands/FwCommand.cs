using System;
using System.Collections.Generic;
using System.Text;

using JALBERIO.FXCommProN2.Server.Interfaces;


namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands
{
    /// <summary>
    /// Base class for one step of a firmware download. Execute runs the step and ResultType reports
    /// how it ended.
    /// </summary>
    public abstract class FwCommand
    {
        /// <summary>
        /// These fields are static, so their values are shared by every command and kept from one
        /// download to the next.
        /// </summary>
        protected static ushort _familyID;
        protected static ushort _customerID;
        protected static bool _oldFX15; 
        
        protected static bool _displayCalibrationsAbsent;
        protected static Dictionary<ushort, byte[]> _displayCalibrations;
        protected static ushort _displayCalibrationsLastAddress;
        
        protected static bool _deviceCalibrationsAbsent;
        protected static Dictionary<ushort, byte[]> _deviceCalibrations;
        protected static ushort _deviceCalibrationsLastAddress;
        
        protected IN2NetworkDevice   _networkDevice;
        protected FxFwDownloadDelegatePercent _pctCallBack;
        protected FxFwDownloadDelegateStatus _opCallback;
        private   string _name;
        protected eFirmwareDownloadingResult _resultType;
        protected static int _originalBaudRate;

        /// <summary>
        /// Pause in ms after a kernel-mode step, before the next command is sent.
        /// </summary>
        internal const int _kWaitTime = 500;

        public abstract eFirmwareDownloadingResult ResultType();
        public abstract bool Execute();
        
        public FwCommand( FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, string name )
        {
            _name = name;
            _networkDevice = networkDevice;
            _pctCallBack = pctCallBack;
            _opCallback = opCallback;
        }


        protected virtual bool _isOldFX15()
        {
            bool returnedValue = false;       
            UInt16 customerIdRecordNumColdStart = 0xFFFD;
            bool bIsUploadOperationOk;
            UInt16 nCustomerId;
            
            // Record 0xFFFD holds the customer ID in its first two bytes, in big-endian order.
            byte[] customerId = _networkDevice.UploadRecord(customerIdRecordNumColdStart, out bIsUploadOperationOk);
            
            nCustomerId = (UInt16)(customerId[0] * 256 + customerId[1]);
            string customerIdHex = nCustomerId.ToString("X");
            
            // The test uses the first hex digit with no leading zeros. Example: 0x1234 gives "1"
            // and returns true, while 0x0345 gives "3" and returns false. A first digit from A to
            // F is read as 10 to 15 and returns false.
            if (Convert.ToInt32(customerIdHex.Substring(0,1), 16) <= 2)
            {
                returnedValue = true;
            }

            return returnedValue;           
        }


        
        /// <summary>
        /// Reads device family and customer id from device
        /// </summary>
        /// <param name="familyID">family you want to read</param>
        /// <param name="customerID">customer id in the device you want to read</param>
        protected virtual void _readDeviceInfo(out ushort familyID, out ushort customerID)
        {
            bool bIsUploadOperationOk;

            UInt16 BoardIdRecordNum = 0xFFFE;
            byte[] boardId = _networkDevice.UploadRecord(BoardIdRecordNum, out bIsUploadOperationOk);

            byte[] auxFamiId = new byte[2];
            byte[] auxCusId = new byte[2];

            // In the board-ID record, bytes 6 and 7 hold the family ID and bytes 8 and 9 hold the
            // customer ID, both big-endian.
            auxFamiId[0] = boardId[6];
            auxFamiId[1] = boardId[7];

            auxCusId[0] = boardId[8];
            auxCusId[1] = boardId[9];

            UInt16 auxVar = (UInt16)(auxFamiId[0] * 256 + auxFamiId[1]);
            familyID = auxVar;

            auxVar = (UInt16)(auxCusId[0] * 256 + auxCusId[1]);
            customerID = auxVar;
        }

        /// <summary>
        /// Writes device family and custom id on device
        /// </summary>
        /// <param name="familyID">family id of the device</param>
        /// <param name="customerID">customer id of device</param>
        protected virtual void _writeDeviceInfo(ushort familyID, ushort customerID)
        {
            ushort fam, cust;

            _readDeviceInfo(out fam, out cust);

            //  Si los datos son diferentes se actualiza el area de ID de Dispositivos en la FLASH
            if (fam != _familyID || cust != _customerID)
            {
                bool bIsUploadOperationOk;
                UInt16 boardIdRecordNum = 0xFFFE;
                // The full record is read again so that every byte outside the two ID fields is
                // written back unchanged.
                byte[] boardId = _networkDevice.UploadRecord(boardIdRecordNum, out bIsUploadOperationOk);

                byte[] familyArray = BitConverter.GetBytes(familyID);
                // BitConverter gives bytes in machine order, which is little-endian on x86. They
                // are reversed to store the big-endian order the device uses.
                Array.Reverse(familyArray);
                Array.Copy(familyArray, 0, boardId, 6, 2);

                byte[] customerArray = BitConverter.GetBytes(customerID);
                Array.Reverse(customerArray);
                Array.Copy(customerArray, 0, boardId, 8, 2);

                //  Descargar informacion
                _networkDevice.BeginDownload();
                _networkDevice.DownloadRecord(boardIdRecordNum, boardId);
                _networkDevice.EndDownload();
            }
        }

        /// <summary>
        /// Reads device calibrations
        /// </summary>
        /// <returns>Dictionary with read data</returns>
        protected virtual Dictionary<UInt16, byte[]> _ReadDeviceCalibrations()
        {
            Dictionary<UInt16, byte[]> readDeviceCalibrations = new Dictionary<UInt16, byte[]>();

            bool bIsUploadOperationOk = false;
            bool bIsBeginUploadOperationOk = false;

            int failCounter = 0;
            UInt16 recordNum = 0xFB00;
            byte[] checkBuffer = null;
                                    
            while (!bIsBeginUploadOperationOk)
            {
                bIsBeginUploadOperationOk = _networkDevice.BeginUpload();

                // After each failed begin, both the upload and the download sessions are ended
                // before retrying. The sixth failure throws.
                if (!bIsBeginUploadOperationOk)
                {
                    _networkDevice.EndUpload();
                    _networkDevice.EndDownload();

                    failCounter ++;

                    if (failCounter>5)
                        throw new Exception("Begin upload failed");
                }
            }

            // Records are read one after another from 0xFB00 until an upload reports success. Only
            // records that return a non-null buffer are stored.
            while (!bIsUploadOperationOk)
            {
                checkBuffer = _networkDevice.UploadRecord(recordNum, out bIsUploadOperationOk);

                if (checkBuffer != null)
                {
                    readDeviceCalibrations.Add(recordNum, checkBuffer);

                    Array.TrueForAll<byte>(checkBuffer, delegate(byte by) { return (by == 0xFF); });
                }

                recordNum++;
            }
            
            return readDeviceCalibrations;
        }

        public string Name
        {
            get { return _name; }
        }         
    }
}
