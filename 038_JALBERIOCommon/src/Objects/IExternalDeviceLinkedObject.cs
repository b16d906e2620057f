namespace JALBERIO.Common.Objects
{
    /// <summary>
    /// Any external object which can be linked to a specific device
    /// </summary>
    public interface IExternalDeviceLinkedObject
    {
        string RelatedDeviceKey
        { get; }
    }
}
