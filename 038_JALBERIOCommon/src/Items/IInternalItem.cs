using System;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Generic item interface
    /// </summary>
    public interface IInternalItem : IApplicationItem
    {
        /// <summary>
        /// Flag indicating if the item is mandatory: it can not be set to Invisible by UI management
        /// </summary>
        Boolean IsMandatory { get; set; }

        /// <summary>
        /// Provides the item visibility info
        /// </summary>
        bool IsVisible { get; set; }

        /// <summary>
        /// Specifies whether the item makes part of User Menu.
        /// </summary>
        bool IsUIVisible { get; set; }
        /// <summary>
        /// True when the user menu may change the item's value.
        /// </summary>
        bool IsUIWritable { get; set; }
        /// <summary>
        /// False when IsVisible must be kept as it is.
        /// </summary>
        bool CanChangeVisibility { get; }

        /// <summary>
        /// False when IsUIVisible must be kept as it is.
        /// </summary>
        bool CanChangeUIVisibility { get; }
    }
}
