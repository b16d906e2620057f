/*
 * Small shared contracts: a visitor over ICommProObject, a generic queue with enqueue, dequeue and
 * peek, and the handler delegates for operation status and network status events.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    //------------------------------------
    public interface IVisitor
    //------------------------------------
    {
        void Visit(ICommProObject obj);
    }

    //------------------------------------
    public interface IQueue<T>
    //------------------------------------
    {
        void Enqueue(T item);
        T Dequeue();
        T Peek();
    }

    public delegate void OperationStatusHandler(object sender, OperationEventArgs e);
    public delegate void NetworkStatusHandler(object sender, NetworkStatusEvent e);
}
