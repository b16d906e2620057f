/*
 * An N2 object item that exposes its IGatewayDevAttribBinding.
 */
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.Common.Items
{
    public interface IGwObjectItem : IN2ObjectItem
    {
        IGatewayDevAttribBinding Binding { get; }
    }
}
