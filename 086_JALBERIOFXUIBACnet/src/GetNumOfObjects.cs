namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the GetNumOfObjects event, that is raised when we wants get the num of objects.
    /// </summary>
    public delegate void GetNumOfObjects(int numOfObjects);
}
