namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Holds the remote and local display applications of a controller, either of which can be
    /// reassigned.
    /// </summary>
    public interface IDisplays
    {
        IDisplayApplication Remote { set; get; }
        IDisplayApplication Locale { set; get; }
    } //End of public interface IDisplays...
}
