namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Page designer <see cref="UIElement"/> selection modes.
    /// </summary>
    public enum DisplaySelectionMode
    {
        /// <summary>
        /// Single is 0, so single selection is the default.
        /// </summary>
        Single=0,
        Multiple,
    }
}
