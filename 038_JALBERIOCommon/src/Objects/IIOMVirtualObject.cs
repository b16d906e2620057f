using JALBERIO.Common.Drawing;

using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.Objects
{
    // Base interface for objects inner a native I/O Module composite object
    public interface IIOMVirtualObject : IVirtualObject, IExternalDeviceLinkedObject, IAppObject
    {
        /// <summary>
        /// Key of the I/O module object that holds this inner object.
        /// </summary>
        string ObjectKey
        { get; set; }

        int IOMChannel
        { get; set; }
    }
}
