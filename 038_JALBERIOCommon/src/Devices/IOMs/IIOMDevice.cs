/*
 * A local bus IOM device that exposes its application id, firmware version and IIOMModel.
 */
namespace JALBERIO.Common.Devices.IOMs
{
    public interface IIOMDevice : ILocalBusDevice
    {
        string ApplicationId { get; }

        string FwVersion { get; }

        IIOMModel Model { get; }
    }
}
