using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// An ICompilablePage provides compilation data (id and offset) of an IPage.
    /// </summary>
    public interface ICompilablePage : ICompilableItem, ICompile
    {
        /// <summary>
        /// Holds the serialized info points of the page for the compiled page tables.
        /// </summary>
        string InfoPointStream { get; set; }
        
    }
}
