using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
    /// <summary>
    /// Represents the set of available information about physical buttons on a particular T1 display.
    /// </summary>
    public interface IButtonsInfo
    {
        /// <summary>
        /// Caps on the tasks a single press or release may run.
        /// </summary>
        int MaxTaskOnPress { get; }

        int MaxTaskOnRelease { get; }

        /// <summary>
        /// Largest number of physical buttons in one multiple-button combination.
        /// </summary>
        int MaxItemsOnMultipleButton { get; }

        /// <summary>
        /// Validation time must lie between the lower and upper bounds and move in steps of
        /// ValidationTimeDelta.
        /// </summary>
        int LowerValidationTime { get; }

        int UpperValidationTime { get; }

        int ValidationTimeDelta { get; }

        GenericSet<ITask> SupportedTasks { get; }

        GenericSet<IButton> SupportedButtons { get; }
    }
}
