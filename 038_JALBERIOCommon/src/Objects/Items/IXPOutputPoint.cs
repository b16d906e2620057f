/*
 * Extends an expansion point with a read-only Input item of type IInput.
 */
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects.Items
{
    public interface IXPOutputPoint : IXPPoint
    {
        IInput Input
        {
            get;
        }
    }
}
