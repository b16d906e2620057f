namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A value that knows its own type and its invalid/default state.
    /// </summary>
    public interface IValue : IStringConvertable
    {
        /// <summary>
        /// Gets the type of the value
        /// </summary>
        IType Type { get; }

        /// <summary>
        /// IsInvalid is settable; IsDefault is read-only.
        /// </summary>
        bool IsInvalid { get; set; }
        bool IsDefault { get; }

        /// <summary>
        /// Converts the value to a float.
        /// </summary>
        float ToSingle();
    }
}
