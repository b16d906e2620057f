namespace JALBERIO.Common.Collections
{
    /// <summary>
    /// How a collection or a display element is copied.
    /// </summary>
    public enum CloningMode
    {
        Deep,
        Shallow,
        WithChildren,
        CutChildren
    }
}
