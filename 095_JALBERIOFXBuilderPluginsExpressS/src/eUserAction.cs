namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// The list of user actions surfaced on the UI
    /// </summary>
    public enum eUserAction
    {
        /// <summary>
        /// Unknown is the default 0, used when no action is set.
        /// </summary>
        Unknown,
        PressDistill,
        PressFilter,
        SaveFile,
        SaveFileAsFx16,
        LoadMechanicalSelectors,
        ChangeMechanicalSelectorsValue,
        SimpleClose,
        CloseAndShow,
        CloseAndCompile
    }
}
