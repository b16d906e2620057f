namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Interface that defines an item containing a structure
    /// </summary>
    public interface IStructItem : IItem
    {
        /// <summary>
        /// Contains all the fields forming the structure
        /// </summary>
        IFieldItems Fields { get; }

        /// <summary>
        /// Retrieves the root containing this struct (Value or FieldItem)
        /// </summary>
        /// <returns></returns>
        IItem RetrieveRoot();
    }
}
