/*
 * Extends an expansion point with a read-only Output item of type IOutput.
 */
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects.Items
{
    public interface IXPInputPoint : IXPPoint
    {
        IOutput Output
        {
            get;
        }
    }
}
