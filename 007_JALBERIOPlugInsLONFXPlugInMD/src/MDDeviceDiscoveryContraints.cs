/*
 * Holds fixed values used to recognise an MD device during discovery: an expected file count, two
 * pairs of file ID and start offset, and a compare length. Of these, the discovery check here
 * reads only nFiles.
 */
namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    public class MDDeviceDiscoveryContraints
    {
        #region Const declarations
        private const int MD_FIRST_FILE_ID = 0xFFED;
        private const int MD_FIRST_FILE_START = 6;
        private const int MD_SECOND_FILE_ID = 0xFFEB;
        private const int MD_SECOND_FILE_START = 4;
        private const int MD_FILE_COMPARE_LENGTH = 4;
        #endregion

        #region Accessors

        public int nFiles
        {
            // The literal 8 must match the length of MDLonConstants.filesInfo, because discovery
            // reads filesInfo[i] for every i below nFiles.
            get { return 8; }
        }
        public int[] firstFileInfo
        {
            get { return new int[2] { MD_FIRST_FILE_ID, MD_FIRST_FILE_START }; }
        }
        public int[] secondFileInfo
        {
            get { return new int[2] { MD_SECOND_FILE_ID, MD_SECOND_FILE_START }; }
        }
        public int compareFilesLength
        {
            get { return MD_FILE_COMPARE_LENGTH; }
        }
        #endregion
    }
}
