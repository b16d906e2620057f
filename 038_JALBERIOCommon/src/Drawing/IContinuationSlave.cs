using JALBERIO.Common.Items;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Source end of a continuation; one master can feed many slaves.
    /// </summary>
    public interface IContinuationSlave : ISource, IConnectionItem, ICanvasElement
    {
        /// <summary>
        /// Continuation that contains this slave
        /// </summary>
        IContinuation Parent { get; }

        /// <summary>
        /// Unique ID for this continuation slave
        /// </summary>
        string Key { get; }


        /// <summary>
        /// Calculate a new key whenever the master is moved
        /// </summary>
        void CalculateKey();
    }
}
