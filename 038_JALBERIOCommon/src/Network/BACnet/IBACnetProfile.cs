/*
 * A protocol profile that also lists its BACnet items.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Network.BACnet
{
    public interface IBACnetProfile : IProtocolProfile
    {
        #region Properties
        List<IBACnetItem> BACnetItems { get; }
        #endregion
    }
}
