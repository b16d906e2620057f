using JALBERIO.Common.Collections;
using FXSimulatorEngine;

namespace JALBERIO.FX.Simulator.ControllerEngine
{
    /// <summary>
    /// The cores the dispatcher drives, in the order InitApplication created them.
    /// </summary>
    public class CoreDevices : SyncronizedCollection
    {
        public void Add(CoreDevice coreDevice)
        {
            this.InnerList.Add(coreDevice);
        }

        public CoreDevice Item(int index)
        {
            return (CoreDevice)this.InnerList[index];
        }
    }

    /// <summary>
    /// The fail relay setting of DEV_CFG: Failure when the application uses the fail relay channel.
    /// </summary>
    public enum EnumBExtension : byte
    {
        Empty = 0,
        Failure = 1
    }
}
