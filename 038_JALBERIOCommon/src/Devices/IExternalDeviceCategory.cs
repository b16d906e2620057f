/*
 * An external device category identified by an integer ID, with a description.
 */
namespace JALBERIO.Common.Devices
{
    public interface IExternalDeviceCategory
    {
        int Id { get; }
        string Description { get; }
    }
}
