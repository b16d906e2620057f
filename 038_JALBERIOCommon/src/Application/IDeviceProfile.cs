/*
 * Describes a device profile as a list of IDeviceCP entries, exposed through a getter.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Application
{
    public interface IDeviceProfile
    {
        #region Properties
        List<IDeviceCP> DeviceCPs {get;}
        #endregion
    }
}
