namespace JALBERIO.FX.Displays.Interfaces.Accounts
{
    /// <summary>
    /// Represents a Login Level
    /// </summary>
    public interface ILevel
    {
        /// <summary>
        /// Id identifies the level; Name is only for display.
        /// </summary>
        int Id { get; }
        string Name { get; }
    }
}
