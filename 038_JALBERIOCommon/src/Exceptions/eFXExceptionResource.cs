namespace JALBERIO.Common.Exceptions
{
    /// <summary>
    /// Defines the generic Resource identifiers that could be referenced by Exceptions
    /// </summary>
    public enum eFXExceptionResource
    {
        /// <summary>
        /// Resource identifier used in exception messages.
        /// </summary>
        file
    }
}
