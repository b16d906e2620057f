/*
 * Button limits of a display model: the maximum number of tasks on press and on release, the
 * maximum number of items in a multiple button, the lower and upper validation times and their
 * step, and the sets of supported tasks and buttons. IDisplay exposes it as ButtonsInfo.
 */
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Buttons
{
    public interface IButtonsInfo
    {
        int MaxTaskOnPress
        {
            get;
        }

        int MaxTaskOnRelease
        {
            get;
        }

        int MaxItemsOnMultipleButton
        {
            get;
        }

        int LowerValidationTime
        {
            get;
        }

        int UpperValidationTime
        {
            get;
        }

        int ValidationTimeDelta
        {
            get;
        }

        ObservableSet<ITask> SupportedTasks
        {
            get;
        }

        ObservableSet<IButton> SupportedButtons
        {
            get;
        }
    }
}
