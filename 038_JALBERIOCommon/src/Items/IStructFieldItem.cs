namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Item that holds fields and can itself be a field of another struct item.
    /// </summary>
    public interface IStructFieldItem : IStructItem, IFieldItem
    {
    }
}
