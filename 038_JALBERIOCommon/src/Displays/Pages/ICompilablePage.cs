/*
 * A page as seen by the compiler: its firmware memory index, its per-table offsets and a settable
 * info point stream string.
 */
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.Common.Displays.Pages
{
    public interface ICompilablePage : IDisplayCompilableItem, ICompile
    {
        string InfoPointStream
        {
            set;
            get;
        }
    }
}
