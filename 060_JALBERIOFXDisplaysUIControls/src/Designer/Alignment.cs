namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Page designer <see cref="UIElement"/> alignment modes.
    /// </summary>
    public enum Alignment
    {
        /// <summary>
        /// The numbers follow declaration order and are not opposite pairs, so Left and Right are
        /// not 0 and 1.
        /// </summary>
        Left = 0,
        Top,
        Bottom,
        Right,
    }
}
