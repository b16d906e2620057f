namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// Number of each region of a .PRN file, as PRNRegion names them: AI 1 to BD 7.
    /// </summary>
    public enum ePRNRegionIndex
    {
        AI = 1,
        BI,
        AO,
        BO,
        ADF,
        ADI,
        BD
    }
}
