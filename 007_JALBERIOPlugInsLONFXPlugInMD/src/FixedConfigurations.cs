namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// Fixed limits of the MD-20 file system.
    /// </summary>
    public class FixedConfigurations
    {
        public const int SCPT_FILE_MAX_SIZE = MDLonConstants.MAX_SCPT2_FILE_SIZE;
    }
}
