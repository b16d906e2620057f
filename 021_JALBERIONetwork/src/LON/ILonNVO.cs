namespace JALBERIO.Network.LON
{
    /// <summary>
    /// A network variable of type output.
    /// </summary>
    public interface ILonNVO : ILonNV
    {
    }
}
