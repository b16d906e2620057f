/*
 * Contract for elements that expose a settable position index and a settable container index.
 */
namespace JALBERIO.Common
{  
    public interface ICollectableElement
    {
        int PositionIndex { get; set; }
        int ContainerIndex { get; set; }
     }
}
