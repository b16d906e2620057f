/*
 * Exposes a wrapped item, a permanence flag and a reference string, all read-only.
 */
using JALBERIO.Common.Items;

namespace JALBERIO.CommPro.VMA.Interfaces
{
    public interface IFxCustomNetworkItem
    {
        IItem Item { get; }
        bool IsPermanent { get; }
        string Reference { get; }
    }
}
