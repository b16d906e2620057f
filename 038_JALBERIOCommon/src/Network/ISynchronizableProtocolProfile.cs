/*
 * Protocol profile that synchronizes with T data, optionally through a supplied synchronizer.
 */
namespace JALBERIO.Common.Network
{
    public interface ISynchronizableProtocolProfile<T> : IProtocolProfile
    {
        void Synchronize(T data);
        void Synchronize(T data, IProtocolSynchronizer<T> synchronizer);
    }
}
