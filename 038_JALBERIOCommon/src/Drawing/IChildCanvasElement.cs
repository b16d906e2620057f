/*
 * A canvas child element with a settable integer presentation order.
 */
namespace JALBERIO.Common.Drawing
{
    public interface IChildCanvasElement
    {
        int PresentationOrder { get; set; }
    }
}
