/*
 * Page limits of a display model: virtual page rows and columns, the maximum points per row and
 * per page, whether icons and images are allowed, the supported timeouts and entry states, and
 * lookup of page types. IDisplay exposes it as PagesInfo.
 */
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Pages
{
    public interface IPagesInfo
    {
        int PageVirtualRows
        {
            get;
        }

        int PageVirtualCols
        {
            get;
        }

        int MaxPointsOnRow
        {
            get;
        }

        int MaxPointsOnPage
        {
            get;
        }

        bool AllowsIcons
        {
            get;
        }

        bool AllowsImages
        {
            get;
        }

        ObservableSet<ITimeout> SupportedTimeouts
        {
            get;
        }

        ObservableSet<IState> SupportedEntryStates
        {
            get;
        }

        IPageType GetPageType(PageTypeEnum type);
    }
}
