/*
 * Adds file transfer, NXE download, node queries and maintenance commands to the base network
 * device. File transfer and download come in asynch and blocking forms, each returning a
 * LongOperationResult. The blocking random read returns its data through an out buffer. Random
 * file access has its own open and close calls, which take a file index and a FileAccess mode.
 */
using System.IO;


using JALBERIO.Common;

namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Interface that represents a Lon network device.
    /// </summary>
    public interface ILonNetworkDevice : INetworkDevice
    {
        LongOperationResult asynchRandomFTPWrite(int fileID, int offset, byte[] buffer);
        LongOperationResult asynchRandomFTPRead(int fileID, int offset, int nBytes);
        LongOperationResult asynchSequentialFTPWrite(int fileID, byte[] buffer);

        int randomFTPOpen(int fileIndex, FileAccess access);
        int randomFTPClose();

        LongOperationResult asynchDownloadNXE(string nxeFileName);
        LongOperationResult blockingRandomFTPWrite(int fileID, int offset, byte[] buffer);
        LongOperationResult blockingSequentialFTPWrite(int fileID, byte[] buffer);
        LongOperationResult blockingRandomFTPRead(int fileID, int offset, int nBytes, out byte[] buffer);
        LongOperationResult blockingDownloadNXE(string nxeFilename);

        /// <summary>
        /// Controls whether events are raised while a blocking operation runs.
        /// </summary>
        bool FireEventsDuringBlockingOperation
        {
            get;
            set;
        }

        string neuronID
        {
            get;
        }

        LonDeviceInfo GetNodeInfo();
        byte[] readMemory(ushort address, int length);

        ILonProfile profile
        {
            get;
        }

        int filesCount
        {
            get;
        }

        /// <summary>
        /// These calls take a file index, while the transfer calls take a file ID.
        /// </summary>
        int getFileID(int fileIndex);
        int getFileSize(int fileIndex);

        LonNodeStatus getNodeStatus();
        /// <summary>
        /// reset, wink and ping each report their outcome as a bool.
        /// </summary>
        bool reset();
        bool wink();
        bool ping();
    }
}
