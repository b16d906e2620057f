using JALBERIO.Common.Items;
using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Target end of a continuation; the slaves act as its sources.
    /// </summary>
    public interface IContinuationMaster : IGraphicTarget, ITarget, IConnectionItem, ICanvasElement
    {
        /// <summary>
        /// Continuation that contains this master
        /// </summary>
        IContinuation Parent { get; }

        /// <summary>
        /// Unique ID for this continuation master
        /// </summary>
        string Key { get; }
    }
}
