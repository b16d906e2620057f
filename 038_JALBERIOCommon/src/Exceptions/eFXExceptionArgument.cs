namespace JALBERIO.Common.Exceptions
{
    /// <summary>
    /// Defines the generic Arguments referenced by Exceptions
    /// </summary>
    public enum eFXExceptionArgument
    {
        /// <summary>
        /// Argument name used when reporting a format error.
        /// </summary>
        ApdFormatException
    }
}
