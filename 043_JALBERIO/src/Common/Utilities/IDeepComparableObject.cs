namespace JALBERIO.Common.Utilities
{
    /// <summary>
    /// An object that DeepObjectComparer orders by the text of its whole value.
    /// </summary>
    public interface IDeepComparableObject
    {
        string ObjectValue { get; }
    }
}
