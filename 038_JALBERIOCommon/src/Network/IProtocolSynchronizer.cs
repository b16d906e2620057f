/*
 * Generic strategy that synchronizes a given synchronizable protocol profile with data of type T.
 */
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.Network
{
    public interface IProtocolSynchronizer<T>
    {
        void Synchronize(ISynchronizableProtocolProfile<T> protocol, T data);
    }
}
