/*
 * Reads a 14-byte block at address 0xFFEA from a LON device and keeps the capacity limits decoded
 * from it. The block is read with one blocking random read. All properties return 0 until
 * loadInstanceDependentConstantsFromDevice has been called, because the struct's fields start at
 * 0.
 */
using JALBERIO.Network.LON;

namespace JALBERIO.FX.LONFileInfo
{
    public struct HwModel
    {
        private int _maxCPStorage;
        private int _maxCPCount;
        private int _maxNVCount;
        private int _maxNVStorage;

        // read from network engine all the device specific constants
        public int loadInstanceDependentConstantsFromDevice(ILonNetworkDevice device)
        {
            byte[] fileBytes;

            JALBERIO.Common.LongOperationResult result = device.blockingRandomFTPRead(0xFFEA, 0x00, 14, out fileBytes);
            // A failed read, a null buffer or any length other than 14 stops decoding with a
            // DownloadException, so no partial values are kept.
            if ((result != JALBERIO.Common.LongOperationResult.SUCCESS) ||
                (fileBytes == null) ||
                (fileBytes.Length != 14))
                throw new DownloadException(-1, "HWMODEL file length corrupted!");

            // Each limit is a big-endian 16-bit value. For example, bytes 0x01 and 0x2C give
            // 1*256+44 = 300. Bytes 0 to 7 are not used here.
            _maxCPCount = fileBytes[8] * 256 + fileBytes[9];
            _maxCPStorage = fileBytes[10] * 256 + fileBytes[11];
            // The NV count is a fixed 62 and is not taken from the device bytes.
            _maxNVCount = 62;
            _maxNVStorage = fileBytes[12] * 256 + fileBytes[13];
            return 0;
        }

        public int maxCPStorage
        {
            get { return _maxCPStorage; }
        }

        public int maxCPCount
        {
            get { return _maxCPCount; }
        }

        public int maxNVCount
        {
            get { return _maxNVCount; }
        }

        public int maxNVStorage
        {
            get { return _maxNVStorage; }
        }
    }
}
