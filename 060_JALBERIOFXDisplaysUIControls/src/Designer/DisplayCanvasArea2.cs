/*
 * Names the two page surface areas by fixed values: client is 0, header is 1.
 */
namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public enum DisplayCanvasArea2
    {
        Client = 0,
        Header= 1,
    }
}
