using System;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays.Folders;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is exposed by the controls able to handle an <see cref="IEnableCondition"/> in its
    /// completeness.
    /// </summary>
    public interface IEnablingConditionEditor : IEditor, System.ComponentModel.ISupportInitialize, IContentReplace
    {
        /// <summary>
        /// This method is used to set the condition being edited.
        /// </summary>
        /// <param name="condition">The <see cref="IEnableCondition"/> to edit.</param>
        void SetEnableCondition(IEnableCondition condition);

        /// <summary>
        /// Gets/Sets the condition name text.
        /// </summary>
        string ConditionName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the condition source name text.
        /// </summary>
        string SourceName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the maximum number of selectable statuses.
        /// </summary>
        int MaxSelectableItems
        {
            // This limits how many statuses may be selected in SelectedStatuses.
            get;
            set;
        }

        /// <summary>
        /// This method is used to set the statuses available for selection.
        /// </summary>
        /// <param name="statusCollection">The available statuses.</param>
        void SetAvailableStatuses(IStates statusCollection);

        /// <summary>
        /// Gets/Sets the selected statuses.
        /// </summary>
        GenericSet<IState> SelectedStatuses
        {
            // This set should stay within MaxSelectableItems. ValidateStateSelection switches that
            // check on or off.
            get;
            set;
        }

        /// <summary>
        /// Raised when the status selection changes.
        /// </summary>
        event EventHandler StatusSelectionChanged;

        /// <summary>
        /// Raised when the condition source is about to change.
        /// </summary>
        event EventHandler<EnableConditionEventArgs> ConditionSourceChanging;

        /// <summary>
        /// Resets the currently displayed contents.
        /// </summary>
        void ResetContent();

        /// <summary>
        /// Used to activate or deactivate the status selection validation.
        /// </summary>
        /// <param name="state">The value to set.</param>
        void ValidateStateSelection(bool state);

        /// <summary>
        /// Gets the valid status for the displayed content.
        /// </summary>
        bool HasErrors { get; }
    }
}
