/*
 * Connects an explorer that lists the application's enable conditions with an editor that shows
 * the selected one, and applies user actions to the application's EnableConditions collection.
 * Explorer commands first pass through a preview handler that sets CanExecute, then reach the
 * command handler, which adds, removes or selects a condition. Adding a condition and changing its
 * source both open a modal point selector dialog to choose the linked application item. Select
 * stores the chosen condition in mSelectedCondition, and the editor's status selection is written
 * back into it. Adds, removals, explorer renames and source changes raise
 * EnablingConditionsChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Displays.UI.Controls;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Folders;
using System.Windows.Forms;


namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Represents the presenter for the enabling conditions builder.
    /// </summary>
    internal class EnablingConditionsPresenter : PresenterBase
    {
        #region — constructor —
        /// <summary>
        /// Initializes a new instance of the <see cref="EnablingConditionsPresenter" /> class.
        /// </summary>
        /// <param name="displayApplication">The display application.</param>
        /// <param name="explorer">The explorer.</param>
        /// <param name="editor">The editor.</param>
        /// <exception cref="System.ArgumentNullException">
        /// explorer; Parameter cannot be null. or
        /// displayApplication; Parameter cannot be null.
        /// </exception>
        /// <faults>
        /// <fault message="explorer is null."></fault>
        /// <fault message="displayApplication is null."></fault>
        /// </faults>
        public EnablingConditionsPresenter(IDisplayApplication displayApplication, IEnablingConditionsExplorer explorer, IEnablingConditionEditor editor)
        {
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");
            if (explorer == null) throw new ArgumentNullException("explorer", "Parameter cannot be null.");

            mApplication = displayApplication;
            mExplorer = explorer;
            mExplorer.SetContent(displayApplication);
            mExplorer.PreviewUserCommand += this.mExplorer_PreviewUserCommand;
            mExplorer.UserCommand += this.mExplorer_UserCommand;
            mExplorer.ItemRenamed += mExplorer_ItemRenamed;
            mExplorer.ItemRenaming += mExplorer_ItemRenaming;

            mEditor = editor;
            // The editor limits how many states one condition may select to the display's limit;
            // Reload applies this limit again.
            mEditor.MaxSelectableItems = mApplication.Display.EnableConditionInfo.MaxEnablingConditionStates;

            mEditor.StatusSelectionChanged += mEditor_StatusSelectionChanged;
            mEditor.ConditionSourceChanging += mEditor_ConditionSourceChanging;
            // The banner stays up until a condition is selected; Select hides it for a condition
            // and shows it again for null.
            mEditor.ShowBanner();
        }
        #endregion

        #region — private data members —

        IDisplayApplication mApplication = null;
        IEnablingConditionsExplorer mExplorer = null;
        IEnablingConditionEditor mEditor = null;
        /// <summary>
        /// Only Select assigns this field, and the status handler writes into it, so it must hold a
        /// condition before statuses change.
        /// </summary>
        IEnableCondition mSelectedCondition = null;
        #endregion

        #region — event handlers —
        /// <summary>
        /// Cancels a rename when another condition already has the new name. The condition being
        /// renamed is skipped, so keeping its own name passes. String == is case-sensitive, so
        /// names that differ only in case are accepted. An event with no associated condition is
        /// never cancelled.
        /// </summary>
        void mExplorer_ItemRenaming(object sender, EnableConditionEventArgs e)
        {
            if (e.AssociatedEnabledCondition != null)
                foreach (var ec in mApplication.EnableConditions)
                    if (ec != e.AssociatedEnabledCondition)
                        if (ec.Name == e.NewItemName)
                        {
                            e.Cancel = true;
                            break;
                        }
        }

        void mExplorer_ItemRenamed(object sender, EnableConditionEventArgs e)
        {
            if (e.AssociatedEnabledCondition != null)
            {
                // Writes the accepted name to the model and mirrors it in the editor's name field.
                e.AssociatedEnabledCondition.Name = e.NewItemName;
                mEditor.ConditionName = e.AssociatedEnabledCondition.Name;
                OnEnablingConditionsChanged();
            }
        }

        void mEditor_ConditionSourceChanging(object sender, EnableConditionEventArgs e)
        {
            // If the dialog is cancelled or no sources exist, item is null and CanExecute is left
            // as it was, so the source does not change.
            IApplicationItem item = _getSelectedAppItem(e.AssociatedEnabledCondition);
            if (item != null)
            {
                e.AssociatedEnabledCondition.ReplaceLinkedItem(item);
                // The source name is read back after ReplaceLinkedItem, so it shows the newly
                // linked item.
                mEditor.SourceName = e.AssociatedEnabledCondition.RelatedApplicationItem.Name;
                OnEnablingConditionsChanged();
                e.CanExecute = true;
            }
        }

        void mEditor_StatusSelectionChanged(object sender, EventArgs e)
        {
            var states = mEditor.SelectedStatuses;
            // For example, with a maximum of 4, choosing 5 states marks the selection invalid and
            // leaves the stored states unchanged, while choosing 3 replaces them.
            bool isValidState = states.Count <= mEditor.MaxSelectableItems;
            mEditor.ValidateStateSelection(isValidState);

            if (isValidState)
            {
                // Clearing before re-adding replaces the whole list, so deselected states are
                // dropped.
                mSelectedCondition.States.Clear();

                foreach (var st in states)
                    mSelectedCondition.States.Add(st);
            }

        }

        void mEditor_ConditionNameChanged(object sender, EventArgs e)
        {
            if (mEditor.ConditionName.Length > 0)
            {
                mSelectedCondition.Name = mEditor.ConditionName;
                mExplorer.UpdateSelectedItem(mSelectedCondition);
                OnEnablingConditionsChanged();
            }
        }


        /// <summary>
        /// Runs after the preview handler; CreateFolder is previewed but has no action here.
        /// </summary>
        void mExplorer_UserCommand(object sender, EnableConditionEventArgs e)
        {
            if (e.CommandType == CommandType.Add) Add(e);
            if (e.CommandType == CommandType.Remove) Remove(e);
            if (e.CommandType == CommandType.SelectionChanged) Select(e.AssociatedEnabledCondition);
        }

        void Select(IEnableCondition condition)
        {
            // BeginInit and EndInit bracket the reload of all editor fields, and the tracked
            // condition is updated before EndInit.
            mEditor.BeginInit();
            if (condition == null)
            {
                mEditor.SetEnableCondition(null);
                mEditor.ResetContent();
                mEditor.ShowBanner();
            }
            else
            {
                mEditor.SetEnableCondition(condition);

                mEditor.ConditionName = condition.Name;
                mEditor.SourceName = condition.RelatedApplicationItem.Name;

                // The offered statuses come from the linked item's enum type, and TypeOverride
                // takes precedence over Type when it is set.
                var ov = condition.RelatedApplicationItem.ReferencedItem;
                var t = ov.TypeOverride;
                var states = (t == null
                              ? (condition.RelatedApplicationItem.ReferencedItem.Type as JALBERIO.Common.Types.IEnumType).States
                              : (t as JALBERIO.Common.Types.IEnumType).States);

                mEditor.SetAvailableStatuses(states);
                // Selected statuses are set after the available ones, so the selection refers to
                // states the editor offers.
                mEditor.SelectedStatuses = condition.States;
                mEditor.Enabled = condition != null;
                mEditor.HideBanner();
            }

            // This is also assigned when the value is null, so deselecting clears the tracked
            // condition.
            mSelectedCondition = condition;

            mEditor.EndInit();
        }

        void Remove(EnableConditionEventArgs e)
        {
            string message;
            // When the condition belongs to a folder, the confirmation message names that folder.
            if (e.AssociatedEnabledCondition.RelatedFolder != null)
                message = string.Format("Condition {0} is associated with folder '{1}'.\nDo you really want to remove it?", e.AssociatedEnabledCondition.Name, e.AssociatedEnabledCondition.RelatedFolder.Name);
            else
                message = string.Format("Do you really want to remove condition '{0}' ?", e.AssociatedEnabledCondition.Name);
            var result = System.Windows.Forms.MessageBox.Show(message, "Remove enabling condition", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question);
            // Answering No leaves the collection unchanged and CanExecute unset.
            if (result == System.Windows.Forms.DialogResult.Yes)
            {
                mApplication.EnableConditions.Remove(e.AssociatedEnabledCondition);
                OnEnablingConditionsChanged();
                // The event's target is the removed condition, and CanExecute is set only after
                // the collection has changed.
                e.SetTargetCondition(e.AssociatedEnabledCondition);
                e.CanExecute = true;
            }
        }

        void Add(EnableConditionEventArgs e)
        {
            // No existing condition is highlighted here, because Add is only allowed when none is
            // associated.
            IApplicationItem item = _getSelectedAppItem(e.AssociatedEnabledCondition);

            if (item != null)
            {
                // A builder taken from the application's pool creates the condition for the chosen
                // item, and the condition is then appended to the collection.
                IEnableConditionBuilder builder = mApplication.BuildersPool.GetBuilder<IEnableConditionBuilder>();
                IEnableCondition condition = builder.CreateEnableCondition(item);
                e.SetTargetCondition(condition);
                mApplication.EnableConditions.Add(condition);
                OnEnablingConditionsChanged();
                e.CanExecute = true;
            }
        }

        void mExplorer_PreviewUserCommand(object sender, EnableConditionEventArgs e)
        {
            // Add is allowed only when no condition is selected and the count is below the
            // display's MaxEnablingConditions. For example, with a limit of 8 and 8 existing
            // conditions, Add is refused. Remove and CreateFolder need a selected condition, and
            // other command types leave CanExecute unchanged.
            if (e.CommandType == CommandType.Add) e.CanExecute = CanAdd(e);
            if (e.CommandType == CommandType.Remove) e.CanExecute = (e.AssociatedEnabledCondition != null);
            if (e.CommandType == CommandType.SelectionChanged) e.CanExecute = true;
            if (e.CommandType == CommandType.CreateFolder) e.CanExecute = e.AssociatedEnabledCondition != null;
        }

        bool CanAdd(EnableConditionEventArgs e)
        {
            if (e.AssociatedEnabledCondition == null) return (mApplication.EnableConditions.Count < mApplication.Display.EnableConditionInfo.MaxEnablingConditions);
            else return false;
        }
        #endregion

        #region — event implementation —
        public event EventHandler<EventArgs> EnablingConditionsChanged;
        protected void OnEnablingConditionsChanged()
        {
            // If no handlers are attached, nothing is raised.
            if (EnablingConditionsChanged != null) EnablingConditionsChanged(this, EventArgs.Empty);
        }
        #endregion

        #region — public properties —

        /// <summary>
        /// Gets a value indicating whether this component has errors.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance has errors; otherwise, <c>false</c>.
        /// </value>
        public override bool HasErrors
        {
            get 
            {
                return mEditor.HasErrors;
            }
        }



        /// <summary>
        /// Gets the name of this component.
        /// </summary>
        public override string Name
        {
            get { return "Enabling conditions"; }
        }
        #endregion

        #region — public methods —

        /// <summary>
        /// Reinitializes this instance.
        /// </summary>
        public override void Reload()
        {
            // Reload refills the explorer and applies the state limit again; it does not
            // resubscribe any handlers.
            mExplorer.SetContent(mApplication);
            mEditor.MaxSelectableItems = mApplication.Display.EnableConditionInfo.MaxEnablingConditionStates;
        }
        #endregion

        #region — internal methods —

        /// <summary>
        /// Opens the point selector in enabling-conditions mode and returns the chosen item, or
        /// null when the dialog is cancelled or cannot be shown. If the condition already has a
        /// linked item, that item is highlighted.
        /// </summary>
        IApplicationItem _getSelectedAppItem(IEnableCondition ec)
        {
            IApplicationItem item = null;
            IPointPageSelector itemSelector = PointPageSelector.GetDialog();
            var selMode = PointPageSelector.GetSelectionMode(mApplication, WorkMode.EnablingConditions);
            itemSelector.SetContent(mApplication, selMode, WorkMode.EnablingConditions);

            if (ec != null && ec.RelatedApplicationItem != null)
            {
                itemSelector.HighLightElement(ec.RelatedApplicationItem.ItemKey);
            }

            DialogResult dlgResult = DialogResult.Cancel;
            // The dialog is shown only when the listed nodes include an enumerator item together
            // with static or volatile points; otherwise a warning is shown and null is returned.
            if (((itemSelector.ListedNodeFlag & ApplicationItemsListedNode.StaticPoint) == ApplicationItemsListedNode.StaticPoint ||
                (itemSelector.ListedNodeFlag & ApplicationItemsListedNode.VolatilePoint) == ApplicationItemsListedNode.VolatilePoint) &&
                (itemSelector.ListedNodeFlag & ApplicationItemsListedNode.EnumeratorItem) == ApplicationItemsListedNode.EnumeratorItem
                )
            {
                dlgResult = itemSelector.ShowDialog();
                if (dlgResult == DialogResult.OK)
                {
                    item = itemSelector.ApplicationItem;
                }
            }
            else
                MessageBox.Show("There are no available sources for Enable Condition.", "FX Builder", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return item;
        }
        #endregion

    }
}
