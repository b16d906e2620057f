namespace JALBERIO.UI.DataGridViewCells
{
    /// <summary>
    /// Side of the cell where the image is drawn.
    /// </summary>
    public enum ImageAlignment : int
    {
        Left = 0,
        Right = 1
    }
}
