/*
 * Extends IDeviceItem with a single flag, IsExplicit.
 */
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    public interface IDeviceCP : IDeviceItem
    {
        #region Properties
        bool IsExplicit { get; }
        #endregion
    }
}
