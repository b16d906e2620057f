using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// The categories of the items the point selector lists, under the names the presenters use.
    /// </summary>
    internal static class ApplicationItemsListedNode
    {
        public const NodeCategories StaticPoint = NodeCategories.PermanentApplicationItem;
        public const NodeCategories VolatilePoint = NodeCategories.VolatileApplicationItem;
        public const NodeCategories EnumeratorItem = NodeCategories.LogicItems;
    }
}
