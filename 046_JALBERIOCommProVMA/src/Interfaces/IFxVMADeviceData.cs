/*
 * Describes a device by name, address and application id; its box flow test objects are built from
 * a byte stream and listed.
 */
using System.Collections.Generic;

namespace JALBERIO.CommPro.VMA.Interfaces
{
    public interface IFxVMADeviceData
    {
        string Name { get; }
        string Address { get; }
        string ApplicationId { get; }
        void BuildBoxFlowTestObjects(byte[] stream);
        IList<IBoxFlowTestObject> IBoxFlowTestObjects { get; }
        bool ToBeTested { get; set; }
        eFxVMANetworkStatus NetStatusDuringTest { get; set; }
    }

}
