/*
 * An item with a settable string Reference.
 */
namespace JALBERIO.Common.Items
{
    public interface ICompilableItem
    {
        string Reference { get; set; }
    }
}
