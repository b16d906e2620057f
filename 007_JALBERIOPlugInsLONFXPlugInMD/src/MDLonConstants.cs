/*
 * Defines the MD device's file IDs and the maximum size of each file, and fills filesInfo, an
 * eight-entry table that pairs each ID with its size limit. The order of the table is the order in
 * which discovery expects the device to report its files. PlugInInfo compares the device's file i
 * with filesInfo[i].fileID, so reordering entries changes which devices are accepted.
 */
using JALBERIO.FX.LONFileInfo;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// Pairs a device file ID with its maximum size in bytes. Because it is a struct, the static
    /// constructor can set the fields of filesInfo elements in place.
    /// </summary>
    public struct FileInfo
    {
        public int fileID;
        public int maxSize;
    }

    public class MDLonConstants : FXLonConstants
    {
        #region Const declarations
        public const int ID_FILE_SCPT_TYPE_2 = 0x2;
        public const int MAX_SCPT2_FILE_SIZE = 0x3C00; // 15KB
        public const int ID_FILE_SCPT_TYPE_1 = 0x1;
        public const int MAX_SCPT1_FILE_SIZE = 0x1000; // 4KB
        public const int ID_FILE_INFO_SIZE = 0xEFFF;
        public const int MAX_FILE_INFO_SIZE_SIZE = 0x20;
        public const int ID_FILE_APD = 0xEFFE;
        public const int MAX_FILE_APD_SIZE = 983040; // Plenty of space to grow for now
        public const int ID_FILE_GENERAL_INFO = 0xEFFD;
        public const int MAX_FILE_GENERAL_INFO_SIZE = 0x20;
        public const int ID_FILE_SISD_INFO = 0xEFFC;
        public const int MAX_SISD_FILE_SIZE = 0x3C49;
        public const int ID_FILE_NV_CONFIG = 0xEFFB;
        /// <summary>
        /// Four bytes per NV configuration entry, matching NV_CONFIG_ENTRY_SIZE, times
        /// MAX_MIP_NV_COUNT entries gives 2048 bytes.
        /// </summary>
        public const int MAX_NV_CONFIG_FILE_SIZE = 4 * 512; // 512 variables
        public const int ID_FILE_ERROR_LOG = 0xEFFA;
        public const int MAX_FILE_ERROR_LOG_SIZE = 0x4;
        public const int MD_FILES_COUNT = 8;
        public const int MD_HIGH_FAMILY_ID = 0x2;
        public const int MD_FW_MAJOR_VERSION = 0x0;
        public const int MAX_MIP_NV_COUNT = 512;
        public const int NV_CONFIG_ENTRY_SIZE = 4;
        #endregion

        /// <summary>
        /// The length 8 is written as a literal and equals MD_FILES_COUNT. readonly fixes only the
        /// array reference; the entries themselves can still be written.
        /// </summary>
        public static readonly FileInfo[] filesInfo = new FileInfo[8];

		/// <summary>
		/// Runs before filesInfo is first read, so the table is complete by the time discovery uses
		/// it. After the two SCPT entries, the IDs descend from 0xEFFF to 0xEFFA.
		/// </summary>
		static MDLonConstants()
        {
            filesInfo[0].fileID = ID_FILE_SCPT_TYPE_2;
            filesInfo[0].maxSize = MAX_SCPT2_FILE_SIZE;
            filesInfo[1].fileID = ID_FILE_SCPT_TYPE_1;
            filesInfo[1].maxSize = MAX_SCPT1_FILE_SIZE;
            filesInfo[2].fileID = ID_FILE_INFO_SIZE;
            filesInfo[2].maxSize = MAX_FILE_INFO_SIZE_SIZE;
            filesInfo[3].fileID = ID_FILE_APD;
            filesInfo[3].maxSize = MAX_FILE_APD_SIZE;
            filesInfo[4].fileID = ID_FILE_GENERAL_INFO;
            filesInfo[4].maxSize = MAX_FILE_GENERAL_INFO_SIZE;
            filesInfo[5].fileID = ID_FILE_SISD_INFO;
            filesInfo[5].maxSize = MAX_SISD_FILE_SIZE;
            filesInfo[6].fileID = ID_FILE_NV_CONFIG;
            filesInfo[6].maxSize = MAX_NV_CONFIG_FILE_SIZE;
            filesInfo[7].fileID = ID_FILE_ERROR_LOG;
            filesInfo[7].maxSize = MAX_FILE_ERROR_LOG_SIZE;
        }
	

    }
}
