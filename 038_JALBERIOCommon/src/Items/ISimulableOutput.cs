/*
 * A simulable item whose value is updated through UpdateValue.
 */
using JALBERIO.Common.Types;
namespace JALBERIO.Common.Items
{
    public interface ISimulableOutput : ISimulableItem
    {
        void UpdateValue(IValue val);
    }
}
