/*
 * NetworkVarType tells CP from NV, and INetworkItem adds a type index and a field collection to a
 * base item.
 */
namespace JALBERIO.Network.LON
{
    public enum NetworkVarType
    {
        CP,
        NV,
    }

    public interface INetworkItem : IBaseItem
    {
        int TypeIndex
        {
            get;
        }

        IFieldItems Fields
        {
            get;
        }
    }
}
