/*
 * Declares enumerations for network item kinds and viewer column indices.
 */
namespace JALBERIO.FX.UI.NetworkViewer
{
    public enum NetworkItemType
    {
        GATEWAY,
        IOM
    }

    public enum NetworkViewColumns
    {
        Device,
        Address,
        Count         // Number of columns
    }
}
