namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Combines the blocking interface operations with their asynchronous forms.
    /// </summary>
    public interface ILonNetworkInterfaceEngine :
        ILonNetworkInterface,
        IAsynchLonNetworkInterface
    {
    }
}
