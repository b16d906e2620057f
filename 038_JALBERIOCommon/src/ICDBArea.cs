namespace JALBERIO.Common
{
    /// <summary>
    /// One area of a controller database image.
    /// </summary>
    public interface ICDBArea
    {
        string Description { get; }

        short FwCode { get; }
    }
}
