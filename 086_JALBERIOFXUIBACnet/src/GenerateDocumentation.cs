namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the GenerateDocumentation event, that is raised when a user wants generate a documentation
    /// </summary>
    /// <param name="fileName">The file name.</param>
    public delegate void GenerateDocumentation(string fileName);
}
