namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Chooses whether profile points are grouped by region or by type.
    /// </summary>
    public enum eProfileVisualization
    {
        ByRegion = 0,
        ByType = 1,

        // Members the callers use under these names.
        ByPointType = ByType,
        GroupByRegion = ByRegion,
        GroupByType = ByType
    }
}
