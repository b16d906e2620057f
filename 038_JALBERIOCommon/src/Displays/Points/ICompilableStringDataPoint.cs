using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Items;
using JALBERIO.Common.Drawing;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Interface of the data point that displays a string
    /// </summary>
    public interface ICompilableStringDataPoint : IApplicationRelatedItem, ICompile
    {
        /// <summary>
        /// Returns the FXType of the item referenced by the string
        /// </summary>
        ePropertyType StringType { get; }

        /// <summary>
        /// Returns the max length of the item referenced by the string
        /// </summary>
        int NumChars { get; }

        /// <summary>
        /// Returns the item (a parameter, a contact or a contact propperty) that is referenced by the string
        /// </summary>
        IStringSource ReferencedItem { get; }
    }
}
