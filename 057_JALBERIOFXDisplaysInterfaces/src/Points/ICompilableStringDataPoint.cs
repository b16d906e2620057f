/*
 * Supplies a string data point's type, length and source for compilation, alongside ICompile
 * offsets.
 */
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface ICompilableStringDataPoint : IApplicationRelatedItem, ICompile
    {
        PropertyTypes StringType { get; }

        int NumChars { get; }

        IStringSource ReferencedItem { get; }
    }
}
