namespace JALBERIO.Utilities.Generics
{
    /// <summary>
    /// A value with a name, such as one state of an enumerated type.
    /// </summary>
    public interface INameValueCouple<TValue, TName>
    {
        TName Name { get; }

        TValue Value { get; }
    }
}
