namespace JALBERIO.Utilities.Cloning
{
    /// <summary>
    /// How a collection is copied: Shallow shares the elements, Deep puts a clone of each element
    /// in the copy. The other names are the spellings callers use for these two.
    /// </summary>
    public enum eCloningMode
    {
        Deep,
        Shallow,
    }
}
