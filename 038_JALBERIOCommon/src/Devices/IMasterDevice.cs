/*
 * A device with extra limits for distributed CPs and NVs, struct variables and array variables.
 */
namespace JALBERIO.Common.Devices
{
    public interface IMasterDevice : IDevice, IBaseDevice
    {


        int MaxNumDistributedCP { get; }
        int MaxNumDistributedNV { get; }

        int MaxNumStructVariables { get; }

        int MaxNumArrayVariables { get; }

    }
}
