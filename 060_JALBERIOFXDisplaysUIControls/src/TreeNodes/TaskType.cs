namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Defines when a task collection is executed.
    /// </summary>
    enum TaskType
    {
        /// <summary>
        /// OnPress is pinned to 0, so it is the default value of a TaskType field.
        /// </summary>
        OnPress = 0,
        OnRelease,
    }
}
