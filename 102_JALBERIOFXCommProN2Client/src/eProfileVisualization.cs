/*
 * Profile grouping modes: by region (0, the default) or by type.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eProfileVisualization
    {
        ByRegion = 0,
        ByType = 1,
    }
}
