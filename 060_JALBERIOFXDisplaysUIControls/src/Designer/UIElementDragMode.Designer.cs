namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// CustomPanel types.
    /// </summary>
    public enum UIElementDragMode
    {
        None = 0,
        Horizontal,
        Vertical, 
        Both,
    }
}
