/*
 * Builds the byte images written to the device's flash file system: SCPT1, SCPT2 in a plain and an
 * _nl form, a zeroed NV config block, the SISD table and a file sizes table. The inputs are a
 * NetworkProfile and the application DB bytes, and setting either one clears every cached image.
 * Each getter builds its image on first use and caches it, except the sizes table, which is
 * rebuilt on every call. Sizes are stored as 3-byte big-endian values by putIntInMemByteArray.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.FX.Profiles;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    // This class is responsible to build all the downloadable structures necessary on MD's FXWeb+ flash file system
    class MDLonStructuresBuilder
    {
        private NetworkProfile netProfile;
        private byte[] appDBBytes;

        public MDLonStructuresBuilder()
        {

        }
        public NetworkProfile networkProfile
        {
            get { return netProfile; }
            set { netProfile = value; clearCachedData(); }
        }
        public byte[] ApplicationByteStream
        {
            get { return appDBBytes; }
            set { appDBBytes = value; clearCachedData(); }
        }
        private int getSCPT1FileSize()
        {
            // E.g. an array length of 10 gives a 5-byte file.
            return netProfile.networkSCPTsInfo.getStringArraySCPT_new2().Length / 2; // 2 ascii hex digit
        }
        private int getSCPT2FileSize()
        {
            return netProfile.networkSCPTsInfo.getStringArraySCPT2().Length;
        }
        private int getSISDFileSize()
        {
            // Seven bytes per SNVT entry plus a 2-byte header; e.g. 3 entries give 23 bytes.
            return netProfile.mappedSNVTsBuilder.getSNVTsDescTableSize() * 7 + 2;
        }
        private int getApplicationDBSize()
        {
            return appDBBytes.Length;
        }
        private int getFileSizesCapacity()
        {
            return 2 + 5 * 6; // # + (2-byte file id + 4-byte size) per file
        }
        /// <summary>
        /// Each entry is a 2-byte big-endian file ID followed by a 4-byte slot whose first 3 bytes
        /// hold the size. Entries start at offsets 2, 8, 14, 20 and 26, and the last byte of each
        /// slot stays 0.
        /// </summary>
        private byte[] createFileSizesByteStream()
        {
            // format:
            // #files
            // filenum
            // filesize

            int fileSizesCapacity = getFileSizesCapacity();
            int scpt1Size = getSCPT1FileSize();
            int scpt2Size = getSCPT2FileSize();
            int sisdSize = getSISDFileSize();
            int apdSize = getApplicationDBSize();

            // # of the files in the FX device file system
            byte[] fileSizesByteStream = new byte[fileSizesCapacity];

            // first 2 bytes indicate how many files are coded here
            fileSizesByteStream[0] = 0;
            fileSizesByteStream[1] = 8;
            // file1=SCPT1
            fileSizesByteStream[2] = 0;
            fileSizesByteStream[3] = 1;
            putIntInMemByteArray(scpt1Size, fileSizesByteStream, 4);
            // file2=SCPT2
            fileSizesByteStream[8] = 0;
            fileSizesByteStream[9] = 2;
            putIntInMemByteArray(scpt2Size, fileSizesByteStream, 10);
            // file123 useless but reserved
            fileSizesByteStream[14] = 0;
            fileSizesByteStream[15] = 123;
            // File 123 always gets size 4, whatever the profile.
            putIntInMemByteArray(4, fileSizesByteStream, 16);
            // file255=SNVTDescTable
            fileSizesByteStream[20] = 0;
            fileSizesByteStream[21] = 255;
            putIntInMemByteArray(sisdSize, fileSizesByteStream, 22);
            // file53247=APDB
            fileSizesByteStream[26] = (byte)(53247 >> 8);
            fileSizesByteStream[27] = (byte)(53247 & 0xff);
            putIntInMemByteArray(apdSize, fileSizesByteStream, 28);

            return fileSizesByteStream;
        }

        /// <summary>
        /// Cached images, where null means not built yet; scpt2 and scpt2_nl are always built
        /// together.
        /// </summary>
        private byte[] nvConfig=null;
        private byte[] sisd = null;
        private byte[] scpt1 = null;
        private byte[] scpt2 = null;
        private byte[] scpt2_nl=null;

        private byte[] createNVConfigByteStream()
        {
            // Always 2048 zero bytes, regardless of the profile.
            byte[]a=new byte[2048];
            for (int i = 0; i < a.Length; i++) a[i] = 0;
            return a;
        }

        private byte[] createSISDByteStream()
        {
            int sisdSize=getSISDFileSize();
            byte[] array = new byte[sisdSize];
            
            // first 2 bytes indicates how many SNVT are before this index position (0 for the first SNVT)
            array[0] = 0;
            // The count is cast to a byte, so only its low 8 bits are stored.
            array[1] = (byte)netProfile.numberOfSNVTs;

            // SNVT entry: neuronID. Offset=0x00
            // SNVT entry: Index. Offset=0x01, size 2
            // SNVT entry:  Scaling. Offset=0x03, size 2
            // SNVT entry: Offset. Offset=0x05, size 2

            for (int i = 0; i < sisdSize-2; i += 7)
            {
                NVDefinitionInfo snvtInfo = netProfile.getSNVT(i / 7);

                array[2 + i] = (byte)snvtInfo.neuronID;
                array[3 + i] = (byte)(snvtInfo.indexInNeuronApplication >> 8);
                array[4 + i] = (byte)(snvtInfo.indexInNeuronApplication & 0xff);

                array[5 + i] = (byte)(snvtInfo.scaling >> 8);
                array[6 + i] = (byte)(snvtInfo.scaling & 0xff);

                array[7 + i] = (byte)(snvtInfo.offset >> 8);
                array[8 + i] = (byte)(snvtInfo.offset & 0xff);
            }

            return array;
        }

        public byte[] getFileSizesByteStream()
        {
            return createFileSizesByteStream();
        }
        public byte[] getSCPT1ByteStream()
        {
            if (scpt1 != null)
                return scpt1;
            createSCPT1File(); // result -> scpt1
            return scpt1;
        }

        /// <summary>
        /// If the requested variant is missing, both variants are rebuilt.
        /// </summary>
        public byte[] getSCPT2ByteStream(bool bMustNL)
        {
            if (bMustNL == true) {
                if (scpt2_nl != null) return scpt2_nl;
            } else {
                if (scpt2 != null) return scpt2;
            }
            createSCPT2File(); // result -> scpt2, scpt2_nl
            return bMustNL ? scpt2_nl : scpt2;
        }

        /// <summary>
        /// Rebuilds both SCPT2 variants on every call, ignoring the cache, and returns the _nl
        /// form.
        /// </summary>
        public byte[] getDownloadThroughN2HelperBytesStream() {
            createSCPT2File(); // result -> scpt2, scpt2_nl
            return scpt2_nl ;
        }

        public byte[] getNVConfigByteStream()
        {
            if (nvConfig != null)
                return nvConfig;
            nvConfig = createNVConfigByteStream();
            return nvConfig;
        }
        public byte[] getSISDByteStream()
        {
            if (sisd != null)
                return sisd;
            sisd = createSISDByteStream();
            return sisd;
        }

        public void clearCachedData()
        {
            scpt1 = null;
            scpt2 = null;
            scpt2_nl = null;
            nvConfig = null;
            sisd = null;
        }

        public string printSCPT1()
        {
            string str;
            // Encoding.GetString throws on a null array, so SCPT1 must have been built first.
            str = Encoding.ASCII.GetString(scpt1);

            return str;
        }

        /// <summary>
        /// The buffer is sized from getStringArraySCPT_new2 but filled from getStringArraySCPT_new.
        /// CopyTo throws if the source is longer, and any shorter tail stays zero.
        /// </summary>
        private void createSCPT1File()
        {
            int fileCapacity=getSCPT1FileSize();
            scpt1=new byte[fileCapacity];
            
            netProfile.networkSCPTsInfo.getStringArraySCPT_new().CopyTo(scpt1, 0);
        }

        private void createSCPT2File()
        {
            scpt2 = netProfile.networkSCPTsInfo.getStringArraySCPT2();

            // The _nl form depends on the application length, so ApplicationByteStream must be set
            // first; a result over SCPT_FILE_MAX_SIZE throws NotSupportedException.
            scpt2_nl = netProfile.networkSCPTsInfo.getStringArraySCPT2_nl( appDBBytes.Length);
            if (scpt2_nl.Length > FixedConfigurations.SCPT_FILE_MAX_SIZE)
                throw new NotSupportedException("Not Supported");

        }

        /// <summary>
        /// Stores value as three big-endian bytes via a six-digit hex string; e.g. 983040 gives
        /// "0F0000", which becomes 0x0F 0x00 0x00. A value above 0xFFFFFF gives more digits, so
        /// only the first six are used and the check below throws; a negative value fails the check
        /// the same way.
        /// </summary>
        public void putIntInMemByteArray(int value, byte[] array, int offset)
        {
            string hexValue = value.ToString("X6");

            //SCPT2
            array[offset] = byte.Parse(hexValue.Substring(0, 2), System.Globalization.NumberStyles.HexNumber);
            array[offset + 1] = byte.Parse(hexValue.Substring(2, 2), System.Globalization.NumberStyles.HexNumber);
            array[offset + 2] = byte.Parse(hexValue.Substring(4, 2), System.Globalization.NumberStyles.HexNumber);

            if ((array[offset] << 16) + (array[offset + 1] << 8) + array[offset + 2] != value)
            {
                throw new NotSupportedException("some loss");
            }
        }
        /// <summary>
        /// Combines three bytes with the byte at offset as the least significant; e.g. 0x01 0x02
        /// 0x03 gives 0x030201.
        /// </summary>
        public int getIntFromMemByteArray(byte[] array, int offset)
        {
            int low = (int)array[offset];
            int mid = ((int)array[offset + 1]) << 8;
            int high = ((int)array[offset + 2]) << 16;
            return low+mid+high;
        }
    }
}
