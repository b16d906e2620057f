/*
 * Describes a kind of page identified by PageTypeEnum: its name, default icon and default entry
 * state, whether it can be removed, and whether, and under which association names, it can be
 * linked to buttons and LEDs.
 */
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Displays.Pages
{
    public interface IPageType
    {
        PageTypeEnum Id
        {
            get;
        }

        string Name
        {
            get;
        }

        int DefaultIconId
        {
            get;
        }

        IState DefaultEntryState
        {
            get;
        }

        bool CanBeRemoved
        {
            get;
        }

        bool CanBeLinkedToButton
        {
            get;
        }

        string ButtonAssociationName
        {
            get;
        }

        bool CanBeLinkedToLed
        {
            get;
        }

        string LedAssociationName
        {
            get;
        }
    }
}
