namespace JALBERIO.Common.Objects
{
    /// <summary>
    /// Base interface for any object that is "external" of a device
    /// (like IOM's or Gateway point)
    /// </summary>
    public interface IExternalObject : IExternalDeviceLinkedObject, INativeObject
    {
        /// <summary>
        /// Index of the object within its external device.
        /// </summary>
        int ObjectIndex
        { get; }
    }
}
