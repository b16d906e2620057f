/*
 * Reports whether a struct item, and each named field, is on the network.
 */
namespace JALBERIO.Common.Network.N2
{
    public interface IN2StructItemInfo
    {
        bool IsOnTheNetwork { get; }

        bool IsFieldOnTheNetwork(string strFieldName);
    }
}
