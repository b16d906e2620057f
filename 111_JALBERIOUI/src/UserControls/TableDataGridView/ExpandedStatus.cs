namespace JALBERIO.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// State of a tree row: None when it has no children.
    /// </summary>
    public enum ExpandedStatus
    {
        None,
        Expanded,
        Collapsed
    }
}
