namespace JALBERIO.Common.Utilities.GenericsDataStructures.DataStructures
{
    /// <summary>
    /// A last-in first-out visitable collection.
    /// </summary>
    public interface IStack<T> : IVisitableCollection<T>
    {
        void Push(T item);

        T Pop();

        T Peek();
    }
}
