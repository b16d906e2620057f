/*
 * Callback signature that reports an item and the new value it took.
 */
namespace JALBERIO.Network.LON
{
    public delegate void ValueChanged(IBaseItem sender, IJCIValue newValue);
}
