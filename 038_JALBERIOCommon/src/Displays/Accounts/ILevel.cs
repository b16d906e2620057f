namespace JALBERIO.Common.Displays.Accounts
{
    /// <summary>
    /// Represents an account level
    /// </summary>
    public interface ILevel
    {
        /// <summary>
        /// The type id, this identifies the level.
        /// </summary>
        int Id
        {
            get;
        }

        /// <summary>
        /// The descriptive name
        /// </summary>
        string Name
        {
            get;
        }
    }
}
