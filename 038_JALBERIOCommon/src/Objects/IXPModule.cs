using System;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects.Items;

namespace JALBERIO.Common.Objects
{
    /// <summary>
    /// A single expansion module, with its point counts and point lists.
    /// </summary>
    public interface IXPModule
    {
        string Name { get; }

        // is number of points of each type in Module
        // (state: complies with "NumberOfAOs" etc. in native object.)
        Byte NumAOs { get; }
        /// <summary>
        /// Each count is a byte, from 0 to 255.
        /// </summary>
        Byte NumAIs { get; }
        Byte NumDOs { get; }
        Byte NumDIs { get; }

        // are the output and input points (objects)
        IReadOnlyList<IXPPoint> XPOutputPoints { get; }
        /// <summary>
        /// Inputs and outputs are kept in separate lists; each list is read-only.
        /// </summary>
        IReadOnlyList<IXPPoint> XPInputPoints { get; }
    }
}
