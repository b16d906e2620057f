namespace JALBERIO.Common.Utilities.GenericsDataStructures.Visitors
{
    /// <summary>
    /// Visits the elements of a visitable collection one by one until HasCompleted turns true.
    /// </summary>
    public interface IVisitor<T>
    {
        bool HasCompleted { get; }

        void Visit(T obj);
    }
}
