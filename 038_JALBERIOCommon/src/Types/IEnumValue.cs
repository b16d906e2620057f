namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Enumeration value that converts to its state or its number.
    /// </summary>
    public interface IEnumValue : IValue, IStringConvertable
    {
        /// <summary>
        /// Converts the value to a state.
        /// </summary>
        /// <returns></returns>
        IState ToState();

        /// <summary>
        /// Converts the value to an integer.
        /// </summary>
        /// <returns></returns>
        int ToNumeric();
    }
}
