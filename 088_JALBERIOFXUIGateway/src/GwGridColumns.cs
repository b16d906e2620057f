/*
 * Numbers nine names 0 through 8 in declaration order.
 */
namespace JALBERIO.FX.UI.Gateway
{
    enum GwGridColumns
    {
        Item,
        EnableGwAttribute,
        BindAsAttribute,
        DefaultValue,
        BindAsInput,
        N2Command,
        WriteMode,
        BindAsOutput,
        ReadMode,
        /// <summary>
        /// Count equals nine only while no value is added or removed above it.
        /// </summary>
        Count
    };
}
