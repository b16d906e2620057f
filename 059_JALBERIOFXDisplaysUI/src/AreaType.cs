namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Identifier for area types handled by the display navigation pane.
    /// </summary>
    public enum AreaType
    {
        /// <summary>
        /// Nothing is the first member and so the default value, standing for no area.
        /// </summary>
        Nothing,
        Folder,
        Page,
        Button,
        Led,
        Accounts,
        EnablingCondition,
        Events,
        Schedulers,
        Trends,
        Languages,
    }
}
