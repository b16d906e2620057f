/*
 * Holds a DeviceIOMCouple together with a settable text reason for its exclusion.
 */
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Filters
{
    public interface IExclusionInfo
    {
        DeviceIOMCouple DeviceIOMCouple { get; set; }
        string          ExclusionReason { get; set; }
    }
}
