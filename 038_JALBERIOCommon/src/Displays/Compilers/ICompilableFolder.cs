namespace JALBERIO.Common.Displays.Compilers
{
    /// <summary>
    /// A folder the display compiler numbers (Index) and whose table offsets it reads back.
    /// </summary>
    public interface ICompilableFolder : ICompile, IDisplayCompilableItem
    {
    }
}
