/*
 * An item that exposes an integer FirmwareCode; IFirmwareTask extends it.
 */
namespace JALBERIO.Common.Displays
{
    public interface IFirmwareItem
    {
        int FirmwareCode { get; }
    }
}
