/*
 * Watch display modes; Both is 3, the sum of Standard (1) and Template (2).
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eWatchVisualization
    {
        None = 0,
        Standard = 1,
        Template = 2,
        Both = 3,
    }
}
