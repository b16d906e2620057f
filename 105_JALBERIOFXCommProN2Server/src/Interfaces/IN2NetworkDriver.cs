/*
 * Declares the driver contract for a bus of N2 devices. OpenInterface turns a position in
 * Interfaces and a baud rate into a handle. Every later per-interface call takes that handle until
 * CloseInterface, and device-level calls also take the one-byte n2Address of the target device.
 * Most methods return an int status and hand their data back through out parameters, so callers
 * check the return before they read those parameters.
 */
using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    public interface IN2NetworkDriver : IDisposable
    {
        /// <summary>
        /// Lookup the system for com ports
        /// </summary>
        string[] Interfaces { get; }

        /// <summary>
        /// interfaceIndex selects an entry of Interfaces. The returned interfaceHandle, not the
        /// index, is what the other per-interface methods expect.
        /// </summary>
        int OpenInterface(Int32 interfaceIndex, Int32 baudRate, out int interfaceHandle);
        N2PhysicalMedium PhysicalMedium
        {
            get;
        }
        
        /// <summary>
        /// Firmware mode takes only the handle, so it acts on the whole interface rather than on
        /// one device address.
        /// </summary>
        void BeginFirmwareMode(Int32 interfaceHandle);
        void EndFirmwareMode(Int32 interfaceHandle);
        bool ChangeRuntimeBaudRate(Int32 interfaceHandle, Int32 newBaudRate);
        int RuntimeBaudRate(int interfaceHandle);

        int CloseInterface(Int32 interfaceHandle);

        int Connect(Int32 interfaceHandle, string connectionString);
        int Disconnect(Int32 interfaceHandle);

        /// <summary>
        /// Takes an index, not a handle, so options can be read for an interface that is not open.
        /// The result is a NetworkInterfaceOption flag set, for example DIAL_UP | IS_CONNECTED.
        /// </summary>
        int GetInterfaceOptions(Int32 interfaceIndex, out NetworkInterfaceOption options);
        int GetInterfaceAddress(Int32 interfaceHandle,out string n2Address);

        int IdentifyDevice(Int32 interfaceHandle, Byte n2Address, out Int32 model, int TimeOut);
        /// <summary>
        /// Whether the point exists comes back in bHasPoint, separate from the int return.
        /// </summary>
        int HasPoint(Int32 interfaceHandle, Byte n2Address,
                          Byte n2Region, Byte n2Point, out bool bHasPoint);

        int StatusUpdateRequest(Int32 interfaceHandle, Byte n2Address, out Byte[] statusBytes);
        int UploadRecord(Int32 interfaceHandle, Byte n2Address, Int32 recordID,
                                out Byte[] recordBytes, out bool bLastRecord);
        int UploadRecord(Int32 interfaceHandle, Byte n2Address, Int32 recordID, Int32 RetryrecordID,
                out Byte[] recordBytes, out bool bLastRecord);
        /// <summary>
        /// Sends the nBytes that start at offset in record, so a slice of a larger buffer can go
        /// out without first copying it.
        /// </summary>
        int DownloadRecord(Int32 interfaceHandle, Byte n2Address, Int32 recordID,
            Byte[] record,
            Int32 offset,
            Int32 nBytes,
            bool bLast);

        /// <summary>
        /// Same as the previous overload, but the caller supplies the N2CMD command byte.
        /// </summary>
        int DownloadRecord(Int32 interfaceHandle, Byte n2Address, Byte N2CMD, Int32 recordID,
            Byte[] record,
            Int32 offset,
            Int32 nBytes,
            bool bLast);

        /// <summary>
        /// Here the record ID is a byte array rather than an Int32, and lengthType is passed along
        /// as well.
        /// </summary>
        int DownloadCustomRecord(Int32 interfaceHandle, Byte n2Address, Byte[] recordID,
            Byte[] record,
            Int32 offset,
            Int32 nBytes,
            bool bLast, Int32 lengthType);

        int DownloadRequest(Int32 interfaceHandle, Byte n2Address, Byte subCommand, out bool bReady);

        int DownloadRequest(Int32 interfaceHandle, Byte n2Address, out bool bReady);

        int DownloadComplete(Int32 interfaceHandle, Byte n2Address);        
        int SendTimeSynch(Int32 interfaceHandle, Byte n2Address);

        /// <summary>
        /// Attributes are addressed by region, point and attribute index. Values travel as raw
        /// bytes in both directions, so any conversion to typed values happens in the caller.
        /// </summary>
        int WritePointAttribute(Int32 interfaceHandle, Byte n2Address,
                                Byte regionIndex,
                                Byte pointIndex,
                                Byte attributeIndex,
                                Byte[] rawValue);
        int ReadPointAttribute(Int32 interfaceHandle, Byte deviceAddress,
                               Byte regionIndex,
                               Byte pointIndex,
                               Byte attributeIndex, out Byte[] rawValue);

        /// <summary>
        /// Returns the point's raw value and its status byte in one call.
        /// </summary>
        int ReadPointValueAndStatus(Int32 interfaceHandle, Byte deviceAddress,
                                  byte regionIndex,
                                  byte pointIndex,
                                  out Byte status, out Byte[] rawValue);

        int RawCmd(Int32 interfaceHandle, Byte[] request, out Byte[] reply);

        int RawCmd(Int32 interfaceHandle, String request, out String reply);
        void GetNetworkParameters(Int32 interfaceHandle, out int Timeout, out int nRetries);
        int SetNetworkParameters(int interfaceHandle, int TimeOut, int nRetries);

        // implementation exclusively with additional commands to 
        // manipulate values directly in the memory 
        int Override(Int32 interfaceHandle, Byte n2Address,
                        Byte           regionIndex,
                        Byte           pointIndex,
                        Byte[]         rawValue);
            
        /// <summary>
        /// Unlike Override, this takes no value, only the point to release.
        /// </summary>
        int OverrideRelease(Int32 interfaceHandle, Byte n2Address,
                        Byte regionIndex,
                        Byte pointIndex);

        int UploadRequest(Int32 interfaceHandle, Byte n2Address, out bool bReady);        
        int UploadComplete(Int32 interfaceHandle, Byte n2Address);
    }
}
