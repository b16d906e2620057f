/*
 * Gives a compiled item a settable index, used by ICompilablePage.
 */
namespace JALBERIO.FX.Displays.Interfaces
{
    public interface ICompilableItem
    {
        int Index { get; set; }
    }
}
