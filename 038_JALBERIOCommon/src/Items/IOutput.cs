using System;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Output of an application object.
    /// </summary>
    public interface IOutput : IObjectItem
    {
        /// <summary>
        /// True if this output is exposed to an external connected object 
        /// (Continuation element such as IContinuationSlave...)
        /// </summary>
        bool IsInternal { get; }

        /// <summary>
        /// True if the output Attribute type indicates an independent output
        /// </summary>
        bool IsTypeDependent { get; }
    }
}
