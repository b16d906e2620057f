/*
 * A point on a gateway device with a short name, description, region, item number, direction and
 * attributes, linked back to its owning device.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Devices.Gateway
{
    public interface IGatewayDevPoint
    {
        string ShortName { get; }
        string Description { get; }
        IList<IGatewayDevAttribute> Attributes { get; set; }
        IGatewayDevice GwDevice { get; }

        #region generic

        string Region { get; }
        bool Selected { get; }
        eDirection Direction { get; set; }
        string ItemNumber { get; }

        #endregion
    }
}
