namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Font types displayed in the combobox.
    /// </summary>
    public enum FontType
    {
        /// <summary>
        /// DotMatrix is 0, so it is the default font type.
        /// </summary>
        DotMatrix=0,
        Segment7,
        Segment,
    }
}
