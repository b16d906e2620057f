namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// Adviser for enable conditions
    /// </summary>
    public interface IEnableConditionsInfo
    {
        /// <summary>
        /// Caps on how many conditions an application may hold and how many states each compares.
        /// </summary>
        int MaxEnablingConditions { get; }

        int MaxEnablingConditionStates { get; }
    }
}
