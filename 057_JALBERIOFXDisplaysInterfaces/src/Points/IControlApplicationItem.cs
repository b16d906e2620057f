using System;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Represents a control application item. 
    /// </summary>
    public interface IControlApplicationItem : IApplicationRelatedItem, ICloneable
    {
        /// <summary>
        /// Gets or sets the item this IControlApplicationItem refers to.
        /// </summary>
        IApplicationItem ReferencedItem { get; set; }

        /// <summary>
        /// Gets the base name.
        /// </summary>
        string Name { get; }
    }
}
