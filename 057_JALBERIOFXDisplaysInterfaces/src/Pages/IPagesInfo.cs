using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// Represents the set of available information about the composition of an IPage 
    /// and the available values for a PageType on a particular display.
    /// </summary>
    public interface IPagesInfo
    {
        /// <summary>
        /// Gets the virtual rows of an IPage.
        /// </summary>
        int PageVirtualRows { get; }

        /// <summary>
        /// Gets the virtual cols of an IPage.
        /// </summary>
        int PageVirtualCols { get; }

        /// <summary>
        /// Placement limits per row and per page; going over them is reported by CheckAdding.
        /// </summary>
        int MaxPointsOnRow { get; }

        int MaxPointsOnPage { get; }

        /// <summary>
        /// Tells whether icons and images may be placed on pages.
        /// </summary>
        bool AllowsIcons { get; }

        bool AllowsImages { get; }

        /// <summary>
        /// Page timeouts must be chosen from this set.
        /// </summary>
        GenericSet<ITimeout> SupportedTimeouts { get; }

        /// <summary>
        /// Gets the set of all states that can represent the entry state of a page.
        /// </summary>
        /// <value>The supported entry states.</value>
        GenericSet<IState> SupportedEntryStates { get; }

        /// <summary>
        /// Gets the type of the page.
        /// </summary>
        /// <param name="type">The type.</param>
        IPageType GetPageType(PageTypeEnum type);
    }
}
