using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Represents a collection of IContinuation
    /// </summary>
    public interface IContinuations :IList <IContinuation>
    {
        /// <summary>
        /// Return the element that has the passed name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        IContinuation GetContinuation(string name);

        /// <summary>
        /// Return the element that has the passed source and target
        /// </summary>
        /// <param name="source"></param>
        /// <param name="target"></param>
        /// <returns></returns>
        IContinuation GetContinuation(ISource source, ITarget target);

        /// <summary>
        /// Return the element that is represented by the passed target
        /// </summary>
        /// <param name="target"></param>
        /// <returns></returns>
        IContinuation GetContinuation(ITarget target);

        /// <summary>
        /// Return the elemnts that have the passed source
        /// </summary>
        /// <param name="source"></param>
        /// <returns></returns>
        IEnumerable<IContinuation> GetContinuations(ISource source);

    }
}
