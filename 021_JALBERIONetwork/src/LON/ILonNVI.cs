namespace JALBERIO.Network.LON
{
    /// <summary>
    /// A network variable of type input.
    /// </summary>
    public interface ILonNVI : ILonNV
    {
    }
}
