namespace JALBERIO.Common
{
    /// <summary>
    /// Base of every builder a builders pool can hand out.
    /// </summary>
    public interface IBuilder
    {
    }
}
