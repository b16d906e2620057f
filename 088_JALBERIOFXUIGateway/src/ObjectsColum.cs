/*
 * Item is zero; count, at one, equals how many values precede it.
 */
namespace JALBERIO.FX.UI.Gateway
{
    public enum ObjectsColum
    {
        Item,
        count
    }
}
