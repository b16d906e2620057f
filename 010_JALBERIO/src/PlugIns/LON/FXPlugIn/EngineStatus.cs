namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    #region enums

    /// <summary>
    /// This enum is used to state the exact status of an engine.
    /// </summary>
    public enum EngineStatus
    {
        /// <summary>
        /// Reordering members changes their underlying values; IDLE is 2.
        /// </summary>
        RUNNING_SHORT_COMMAND,
        RUNNING_LONG_COMMAND,
        IDLE,
    }

    #endregion enums
}
