using System.Linq;

using JALBERIO.Common.Items;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Target whose link to its source is drawn as a path.
    /// </summary>
    public interface IGraphicTarget : ITarget, IConnectionItem
    {
        /// <summary>
        /// Path to the source from its associated target
        /// </summary>
        IGraphicPath PathToSource { get; set; }
    }
}
