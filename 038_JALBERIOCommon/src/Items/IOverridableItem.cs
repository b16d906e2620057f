using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Item interface that supports unit-dependent type override
    /// </summary>
    public interface IOverridableItem
    {
        /// <summary>
        /// Changes the item type according to an overridable type (used together with unit-dependent attributes)
        /// </summary>
        IType TypeOverride { get; set; }
    }
}
