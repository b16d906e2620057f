using System;
using System.Linq;

using JALBERIO.Common.Items;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// A display point bound to an item of the control application.
    /// </summary>
    public interface IControlApplicationItem : IApplicationRelatedItem, ICloneable
    {
        /// <summary>
        /// When set, Name is taken from this item instead of the point's own value.
        /// </summary>
        IApplicationItem ReferencedItem { get; set; }

        /// <summary>
        /// Point name. If the referenced item exists, it is retrieved from that one.
        /// </summary>
        string Name { get; }
    }
}
