using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    /// <summary>
    /// Values are codes, not sizes: BufferLength_256 is 2, so casting to int gives 2, not 256.
    /// Unknown (255) means no size is known.
    /// </summary>
    public enum eBufferLength
    {
        BufferLength_32 = 0,
        BufferLength_128 = 1,
        BufferLength_256 = 2,
        BufferLength_512 = 3,
        Unknown = 255,
    };
    
    /// <summary>
    /// Same scheme: the underlying values are indexes 0..4, not bits per second. Map the name to a
    /// rate rather than casting.
    /// </summary>
    public enum eBaudRate
    {
        BaudRate_9600 = 0,
        BaudRate_19200 = 1,
        BaudRate_38400 = 2,        
        BaudRate_76800 = 3,
        BaudRate_115600 = 4,
        Unknown = 255,
    };

    /// <summary>
    /// N2 device interface to receive exchange access to N2Driver for this specific device
    /// </summary>
    public interface IN2NetworkDevice : INetworkDevice, IDisposable
    {
        /// <summary>
        /// Returns an int status and reports the model through the out parameter.
        /// </summary>
        int IdentifyDevice(out int model, int TimeOut);
        void ReSetFwVersion();

        void BeginFirmwareMode();
        void EndFirmwareMode();
        bool BeginUpload();
        bool EndUpload();
        byte[] UploadRecord(ushort recordID);
        byte[] UploadRecord(ushort recordID, out bool bLastRecord);
        byte[] UploadRecord(ushort recordID, ushort RetryRecordID, out bool bLastRecord);

        void DownloadRecord(ushort recordID, string recordAsAsciiString);
        void DownloadRecord(ushort recordID, string recordAsAsciiString, bool bLast);
        void DownloadRecord(ushort recordID, byte[] record);
        void DownloadRecord(ushort recordID, byte[] buffer, int offset, int nBytes);
        void DownloadRecord(ushort recordID, byte[] buffer, int offset, int nBytes, bool bLast);
        void DownloadRecord(ushort recordID, byte[] record, bool bLast);
        void DownloadRecord(byte N2CMD, ushort recordID, byte[] record, bool bLast);
        void DownloadCustomRecord(byte[] recordID, byte[] record, bool bLast, int lengthType);
        bool BeginDownload();
        bool BeginDownloadFw();
        bool EndDownload();        
        bool SendTimeSynch();
        bool Ping(int TimeOut);

        /// <summary>
        /// Takes TimeOut then nRetries, both int, so swapped arguments still compile.
        /// GetNetworkParameters returns the same pair in the same order.
        /// </summary>
        int SetNetworkParameters(int TimeOut, Int32 nRetries);
        int GetTimeout();
        void GetNetworkParameters(out int Timeout, out int nRetries);
        bool ChangeRuntimeBaudRate(int newBaudRate);

        int RuntimeBaudRate
        {
            get;
        }
        /// <summary>
        /// the status of this oject
        /// </summary>
        N2DeviceStatus ReadStatus();

        bool ChangedStatus();

        /// <summary>
        /// Check for all valid commands for this device through a GetSupportedOperation N2 command  and update data
        /// </summary>
        void UpdateSupportedOperation();

        /// <summary>
        /// Update the firmware version data of this device
        /// </summary>
        void UpdateNewFwVersion();

        /// <summary>
        /// Query device through SendStatus() hof its state
        /// </summary>
        N2DeviceStatus Status
        {
            get;
            set;
        }

        ushort FamilyID
        {
            get;
        }

        /// <summary>
        /// The version of the FX fwi
        /// </summary>
        ushort FwVersion
        {
            get;
        }

        byte[] FwVersionStream
        {
            get;
            set;
        }

        ushort CustomerID
        {
            get;
            set;
        }

        /// <summary>
        /// The vendor part of the product code
        /// </summary>
        byte VendorID
        {
            get;
        }


        /// <summary>
        /// implementation specific
        /// </summary>
        ushort SupportedOperation
        {
            get;
        }

        byte[] SupportedOperationStream
        {
            get;
        }

        /// <summary>
        /// Check PI family instead od the old FX family for each device 
        /// </summary>
        bool IsFxDevice
        {
            get;
        }

        /// <summary>
        /// Depends on the family and the version of FX device
        /// </summary>
        bool HexProtocolSupported
        {
            get;
        }

        /// <summary>
        /// Holds an eBufferLength code, or Unknown when none is determined.
        /// </summary>
        eBufferLength CurrentBufferLength
        {
            get;
            set;
        }

        N2PhysicalMedium PhysicalMedium
        {
            get;
        }

    }
}
