using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Defines the management of a PointPageSelector
    /// </summary>
    public partial class PointPageSelector : Form, IPointPageSelector
    {
        /// <summary>
        /// One shared dialog is reused by GetDialog, so its fields, title and position carry over
        /// between uses.
        /// </summary>
        private static PointPageSelector mInstance;

        private string _highLightKey;

        internal PointPageSelector()
        {
            InitializeComponent();
        }
        #region Properties
       
        /// <summary>Handler for the event of the selection changed</summary>
        private void applicationButtonTargetExplorer1_SelectionChanged(object sender, EventArgs e)
        {
            // OK is enabled only while the explorer reports a selectable target. DoEvents
            // processes pending messages so the layout updates at once.
            btnOk.Enabled = selector.CanSelectTarget;
            // force the layout of the controls on the form
            Application.DoEvents();
        }

        /// <summary>Highlights specified element</summary>
        public void HighLightElement(string key)
        {
            _highLightKey = key;
        }

        #endregion

        #region IPointPageSelector Members
        /// <summary>
        /// Returns the flags defining which node categories are listed by the selector. It is 
        /// up to the client to decide how to handle a mixed list, for instance sorting it.  
        /// </summary>
        public NodeCategories ListedNodeFlag
        {
            get { return selector.ListedNodeFlag; }
        }

        /// <summary>Sets the Display</summary>
        public void SetContent(IDisplayApplication application, PointPageSelectionModes selectionMode, WorkMode pagesWorkingMode)
        {
            // Same as the full overload, with no type filter and single selection.
            SetContent(application, selectionMode, pagesWorkingMode, null);
        }
        /// <summary>
        /// Sets the Display, filtering by the given type
        /// </summary>
        public void SetContent(IDisplayApplication application, PointPageSelectionModes selectionMode, WorkMode pagesWorkingMode, IType filterType)
        {
            SetContent(application, selectionMode, pagesWorkingMode, filterType, false);
        }

        /// <summary>Sets the Display.</summary>
        public void SetContent(IDisplayApplication application, PointPageSelectionModes selectionMode, WorkMode pagesWorkingMode, IType filterType, bool multiSelect)
        {
            // Stored so GetApplicationItems can tell whether to ask the explorer for a list or
            // wrap the single item.
            mIsMultiSelect = multiSelect;

            selector.SetContent(application, selectionMode, pagesWorkingMode, filterType, multiSelect);
            // Sets the title by work mode. Any mode not listed keeps the title left from the
            // previous use of the shared instance.
            switch (pagesWorkingMode)
            {
                case WorkMode.FoldersAndPages:
                    this.Text = "Select Points";
                    break;

                case WorkMode.FoldersAndPagesReplace:
                    this.Text = "Select Points";
                    break;

                case WorkMode.ButtonAssociation:
                    this.Text = "Select Target";
                    break;
                case WorkMode.LedAssociation:
                    this.Text = "Select Source";
                    break;
                case WorkMode.EnablingConditions:
                    this.Text = "Select Source";
                    break;

            }
            // The fitting option exists only for FoldersAndPages, and only when the display allows
            // automatic fitting; otherwise AutomaticFitting reports false.
            if (pagesWorkingMode == WorkMode.FoldersAndPages)
            {
                m_automaticFittingVisible = application.Display.AllowsAutomatingFitting;
            }
            else
            {
                m_automaticFittingVisible = false;
            }

            this.chkAutomaticFitting.Visible = m_automaticFittingVisible;

            return;
        }

        /// <summary>Gets the Target</summary>
        public IApplicationTarget Target
        {
            get
            {
                return selector.Target;
            }
        }
        /// <summary>
        /// Gets the Source
        /// </summary>
        public IApplicationSource Source
        {
            get
            {
                return selector.Source;
            }
        }
        /// <summary>
        /// ApplicationItem retrieves the latest selected Source/Target
        /// to be converted by <see cref="GetApplicationItems"/>
        /// </summary>
        public IApplicationItem ApplicationItem
        {
            get
            {
                return selector.ApplicationItem;
            }
        }

        /// <summary>Returns the user choice</summary>
        public SelectorChoice UserChoice
        {
            get
            {
                return selector.UserChoice;
            }
        }

        /// <summary>Overrides Form.ShowDialog</summary>
        public new DialogResult ShowDialog()
        {
            // The tree is expanded and the stored key highlighted on every show, before the modal
            // loop starts.
            selector.ExpandAll();
            selector.HighLightElement(_highLightKey);
            DialogResult tempRes = base.ShowDialog();
            // The first show centres on the parent. Later shows of the reused instance keep the
            // position where the dialog last was.
            StartPosition = FormStartPosition.Manual;
            // The key is cleared so the next show highlights nothing unless HighLightElement is
            // called again.
            _highLightKey = "";
            return tempRes;
        }

        public List<IApplicationItem> GetApplicationItems()
        {
            // Without multi-selection, the result is always a one-element list holding
            // ApplicationItem.
            if (!mIsMultiSelect)
                return new List<IApplicationItem> { ApplicationItem };
            return selector.GetApplicationItems();
        }
        #endregion

        /// <summary>Handle the OK event of the user</summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>Handle the Cancel event of the user</summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>Resets the selection and disable the OK button</summary>
        public void ResetSelection()
        {
            btnOk.Enabled = false;
        }
        /// <summary>
        /// Gets the singleton instance of PointPageSelector dialog
        /// </summary>
        /// <returns></returns>
        static public IPointPageSelector GetDialog()
        {
            // Created on first request; later calls return the same instance.
            if (mInstance == null)
                mInstance = new PointPageSelector();

            // Every fetch disables OK until the user makes a selection again.
            mInstance.ResetSelection();

            return mInstance;
        }
        /// <summary>
        /// Generates the selection mode flags for the given work mode
        /// </summary>
        static public PointPageSelectionModes GetSelectionMode(IDisplayApplication application, WorkMode workMode)
        {
            DisplayCapability capability;
            PointPageSelectionModes selectionMode = PointPageSelectionModes.None;
            // Maps the work mode to the display capability whose visible profiles decide what can
            // be selected. Any other mode throws.
            switch (workMode)
            {
                case WorkMode.FoldersAndPages:
                case WorkMode.FoldersAndPagesReplace:
                    capability = DisplayCapability.Pages;
                    break;

                case WorkMode.ButtonAssociation:
                    capability = DisplayCapability.Buttons;
                    break;

                case WorkMode.LedAssociation:
                    capability = DisplayCapability.Leds;
                    break;
                case WorkMode.EnablingConditions:
                    capability = DisplayCapability.EnableConditions;
                    break;
                default:
                    throw new InvalidProgramException("Invalid workmode passed to PointPageSelectionModes.GetSelectionMode method.");
 
            }

            ProfileTypes supportedType = application.GetVisibleProfiles(capability);

            // Only the ApplicationPoint and DevicePoint profile flags are mapped. If neither is
            // present, the result stays None.
            if((supportedType & ProfileTypes.ApplicationProfile) > 0)
                    selectionMode |= PointPageSelectionModes.ApplicationPoint;
            if ((supportedType & ProfileTypes.DeviceProfile) > 0)
                selectionMode |= PointPageSelectionModes.DevicePoint;
            
            return selectionMode;
        }
        /// <summary>
        /// Gets Automatic fitting value when dialog is accepted.
        /// </summary>
        public bool AutomaticFitting
        {
            get
            {
                // if the checkbox is not visible, always return false
                if (m_automaticFittingVisible)
                    return mAutomaticFitting;
                else
                    return false;
            }
        }

        /// <summary>Cleares the selection</summary>
        public void ClearSelection()
        {
            selector.ClearSelection();
        }

        /// <summary>
        /// Event for changes of the AutomaticFitting checkbox.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkAutomaticFitting_CheckedChanged(object sender, EventArgs e)
        {
            // Stored in a static field, so the choice applies to every instance and persists
            // across shows.
            mAutomaticFitting = chkAutomaticFitting.Checked;
        }

        private bool mIsMultiSelect = false;
        /// <summary>
        /// Starts true to match the checkbox, which is checked by default.
        /// </summary>
        private static bool mAutomaticFitting = true;
        private bool m_automaticFittingVisible = false;
    }
}
