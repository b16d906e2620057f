namespace JALBERIO.Network.LON
{
    /// <summary>
    /// This interface represents a Field of a Struct.
    /// </summary>
    public interface IFieldItem : IBaseItem
    {
        /// <summary>
        /// Interface that provides access to the the collection of contained fields.
        /// </summary>
        IFieldItems Fields
        {
            get;
        }
    }
}
