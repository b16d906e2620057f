using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Helper user control that allows the selection of buttons for a given display. Performs appropriate validation on the
    /// specific combination of buttons using the display's logic.
    /// </summary>
    public class ButtonsSelector : UserControl, IButtonSelector,ISupportInitialize
    {

        #region Fields

        /// <summary>
        /// Minimum number of buttons an editable selection must have to be valid.
        /// </summary>
        private const int MIN_BUTTONS_SELECTION = 2;

        private IDisplayApplication mApplication;
        private bool mIsEditable;

        /// <summary>
        /// Reflects the user controls initializing mode.
        /// </summary>
        private bool mInitMode = false;

        /// <summary>
        /// Collects an existing or a newly created button so the combination can be checked. Depending on whether the logic
        /// requires exclusivitiness or order of button key press this may need to be used for combination checking or initialization.
        /// </summary>
        private IApplicationButton mAssociatedButton;

        private CheckedListBox clbButtons;

        private IContainer components = null;

        #endregion

        #region Events

        [Category("Custom")]
        public event EventHandler ButtonSelectionChanged;
        [Category("Custom")]
        public event EventHandler<ButtonSelectorEventArgs> SelectionError;

        #endregion


        /// <summary>
        /// Inits the ButtonSelector.
        /// </summary>
        public ButtonsSelector()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Prepares the control with the adequate content.
        /// </summary>
        /// <param name="displayApplication">Application whose buttons are going to be selected.</param>
        public void SetContent(IDisplayApplication displayApplication)
        {               
            mApplication = displayApplication;

            clbButtons.Items.Clear();

            if (displayApplication == null)
                return;

            // The list shows the buttons the display supports, in its own order.
            foreach (IButton b in displayApplication.Display.ButtonsInfo.SupportedButtons)
            {
                clbButtons.Items.Add(b);
            }
        }

        /// <summary>
        /// Gets the buttons that the user has selected.
        /// </summary>
        public GenericSet<IButton> SelectedButtons
        {
            get
            {
                GenericSet<IButton> set = new JALBERIO.Utilities.Collections.Generics.ObservableSet<IButton>();

                foreach (IButton b in clbButtons.CheckedItems)
                {
                    set.Add(b);
                }

                return set;
            }
            set
            {
                if (value == null)
                {
                    //uncheck all
                    mSuppressEvent = true;

                    for (int i = 0; i < clbButtons.Items.Count; i++)
                    {
                        clbButtons.SetItemChecked(i, false);
                    }

                    mSuppressEvent = false;
                }
                else
                {
                    for (int i = 0; i < clbButtons.Items.Count; i++)
                    {
                        var item = clbButtons.Items[i] as IButton;
                        // Checking here runs the ItemCheck handler for each item, so the group
                        // rule and events still apply.
                        clbButtons.SetItemChecked(i, value.Contains(item));
                    }
                }
            }
        }

        /// <summary>
        /// Gets whether the current combination of buttons is valid or not.
        /// </summary>
        public bool IsValid
        {
            get
            {
                // A read-only selector skips the minimum; the maximum and combination checks still
                // run, and the count check needs an application.
                var validMinimum = (IsEditable) ? (SelectedButtons.Count >= MIN_BUTTONS_SELECTION) : true;
                return validMinimum && (!SelectionCountExceeded) && IsCombinationValid;
            }
        }

        /// <summary>
        /// Gets/sets whether the buttons can be edited or not.
        /// </summary>
        public bool IsEditable
        {
            get
            {
                return mIsEditable;
            }
            set
            {
                mIsEditable = value;
                this.Enabled = value;
            }
        }

        public void SetApplicationButton(IApplicationButton button)
        {
            mAssociatedButton = button;
        }

        #region Private methods

        public void BeginInit()
        {
            mInitMode = true;
        }

        public void EndInit()
        {
            mInitMode = false;
        }

        /// <summary>
        /// Processes the checking of buttons on the interface.
        /// </summary>
        private void clbButtons_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Refuses a button whose group already has a checked button, so each group gives at
            // most one button.
            if (e.NewValue == CheckState.Checked)
            {
                IButton b = (IButton)clbButtons.Items[e.Index];

                //Check if the same group was already selected.
                var result = CheckGroup(b);

                if (!result)
                {
                    e.NewValue = CheckState.Unchecked;
                    return; 
                }
            }

            //do not allow the recursion because the single selection,
            //the trigger of the event asks to setitemchecked.
            clbButtons.ItemCheck -= new ItemCheckEventHandler(clbButtons_ItemCheck);

            if (e.NewValue == CheckState.Checked)
                clbButtons.SetItemChecked(e.Index, true);
            else
                clbButtons.SetItemChecked(e.Index, false);

            clbButtons.ItemCheck += new ItemCheckEventHandler(clbButtons_ItemCheck);

            // Validation errors are not raised during BeginInit/EndInit.
            if (!mInitMode)
                CheckConsistence();

            //don't notify to the host if the buttons is not selectable
            if (ButtonSelectionChanged != null && !mSuppressEvent && IsValid)
                ButtonSelectionChanged(this, EventArgs.Empty);
        }

        private bool mSuppressEvent = false;

        private bool CheckGroup(IButton button)
        {
            foreach (IButton b in clbButtons.CheckedItems)
            {
                // Buttons compare by group only, so two buttons of one group cannot both be
                // checked.
                if (b.Group == button.Group)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Returns true if the combination of buttons is valid according to the logic of the display.
        /// </summary>
        private bool IsCombinationValid
        {
            get
            {
                if (IsEditable)
                {
                    // CheckButtonsCombination returning true means the combination is taken, so
                    // its result is negated. An existing button is passed when set.
                    if (mAssociatedButton == null)
                        return (!mApplication.CheckButtonsCombination((JALBERIO.Utilities.Collections.Generics.ObservableSet<IButton>)this.SelectedButtons));
                    else
                        return (!mApplication.CheckButtonsCombination(mAssociatedButton, (JALBERIO.Utilities.Collections.Generics.ObservableSet<IButton>)this.SelectedButtons));
                }

                return true;
            }
        }

        /// <summary>
        /// Returns true if the buttons exceed the maximum of buttons allowed.
        /// </summary>
        private bool SelectionCountExceeded
        {
            get { return (SelectedButtons.Count > mApplication.Display.ButtonsInfo.MaxItemsOnMultipleButton); }
        }

        private void CheckConsistence()
        {
            if ( SelectionError != null && !mSuppressEvent)
            {
                if (!IsValid)
                {
                    string message = null;

                    // Messages are checked in rising priority; a later match overwrites, so too
                    // few buttons beats too many, which beats a used combination.
                    if (!IsCombinationValid)
                        message = "Key combination is already in use.";

                    if (SelectionCountExceeded)
                        message = string.Format("Only {0} buttons can be selected.", mApplication.Display.ButtonsInfo.MaxItemsOnMultipleButton);

                    if (SelectedButtons.Count < MIN_BUTTONS_SELECTION)
                        message = string.Format("At least {0} buttons must be selected.", MIN_BUTTONS_SELECTION);

                    SelectionError(this, new ButtonSelectorEventArgs(message));
                }
                else
                {
                    // A null message tells the host the earlier error no longer applies.
                    SelectionError(this, new ButtonSelectorEventArgs(null));    
                }
            }
        }
        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.clbButtons = new System.Windows.Forms.CheckedListBox();
            this.SuspendLayout();
            // 
            // clbButtons
            // 
            this.clbButtons.CheckOnClick = true;
            this.clbButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clbButtons.FormattingEnabled = true;
            this.clbButtons.Location = new System.Drawing.Point(0, 0);
            this.clbButtons.Name = "clbButtons";
            this.clbButtons.Size = new System.Drawing.Size(317, 199);
            this.clbButtons.TabIndex = 1;
            this.clbButtons.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.clbButtons_ItemCheck);
            // 
            // ButtonsSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.clbButtons);
            this.Name = "ButtonsSelector";
            this.Size = new System.Drawing.Size(317, 203);
            this.ResumeLayout(false);

        }

        #endregion
    
    }
    
}
