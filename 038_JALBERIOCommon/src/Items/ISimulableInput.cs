/*
 * A simulable item whose value can be set through SetValue.
 */
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    public interface ISimulableInput : ISimulableItem
    {
        void SetValue(IValue val);
    }
}
