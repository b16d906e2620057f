/*
 * A firmware item that also carries the TaskTypeEnum code of a task.
 */
namespace JALBERIO.Common.Displays.Buttons
{
    public interface IFirmwareTask : IFirmwareItem
    {
        TaskTypeEnum FirmwareTypeCode
        {
            get;
        }
    }
} // End of namespace JALBERIO.Common.Displays.Buttons
