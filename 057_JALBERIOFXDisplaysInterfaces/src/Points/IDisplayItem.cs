/*
 * Sortable display item with a category and a menu position.
 */
namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface IDisplayItem : System.IComparable
    {
        DisplayItemCategory CategoryId { get; }

        int OrderInMenu { get; }
    }
}
