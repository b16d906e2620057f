namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Grid line types.
    /// </summary>
    public enum GridType
    {
        /// <summary>
        /// Line is 0, so it is the default grid type.
        /// </summary>
        Line =0,
        Point,
    }
}
