using System.Linq;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Link made of one master and any number of slaves, joining items across the drawing.
    /// </summary>
    public interface IContinuation
    {
        /// <summary>
        /// Unique ID for this continuation
        /// </summary>
        string Id { get; set; }

        /// <summary>
        /// Display name of this continuation
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// Master of this continuation
        /// </summary>
        IContinuationMaster Master { get; }

        /// <summary>
        /// Slaves of this continuation
        /// </summary>
        IReadOnlyList<IContinuationSlave> Slaves { get; }

        /// <summary>
        /// Create a slave that represents this continuation
        /// </summary>
        /// <returns></returns>
        IContinuationSlave CreateContinuationSlave();

        /// <summary>
        /// Remove the passed slave from the slaves of this continuation
        /// </summary>
        /// <param name="slave"></param>
        void RemoveContinuationSlave(IContinuationSlave slave);

        /// <summary>
        /// Add the passed slave to the slaves of this continuation
        /// </summary>
        /// <param name="slave"></param>
        void AddContinuationSlave(IContinuationSlave slave);
    }
}
