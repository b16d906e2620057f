/*
 * Edits a page's name, timeout and entry state, and exposes the embedded page designer.
 * SetContents fills the timeout and entry-state combos and gives the name box its character rules.
 * The Timeout and EntryState properties read and set the combos' selection directly. Changes
 * reported to OnPageStatusChanged are passed on as PageStatusChanged. BeginInit/EndInit and
 * SetContents share the mInitializing flag, and no event is raised while it is set.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;
using JALBERIO.FX.Displays.UI.Controls.Designer;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Editor of a page: its name, timeout and entry state above the page designer.
    /// </summary>
    public partial class PageEditor : UserControl, IPageEditor
    {
        /// <summary>
        /// While true, OnPageStatusChanged raises nothing, so filling or setting the controls from
        /// code is not reported as a page change.
        /// </summary>
        private bool mInitializing = false;
        private ContentPresenter mContentPresenter;

        public PageEditor()
        {
            InitializeComponent();
        }

        public event EventHandler PageStatusChanged;

        public void BeginInit()
        {
            mInitializing = true;
        }

        public void EndInit()
        {
            mInitializing = false;
        }

        public void SetContents(GenericSet<ITimeout> timeouts, GenericSet<IState> entryStates, ICharactersInfo charactersInfo)
        {
            // Set here as well, so clearing and refilling the lists, which changes their
            // selection, does not raise PageStatusChanged.
            mInitializing = true;
            cboTimeout.Items.Clear();
            // A null set leaves that combo empty instead of throwing.
            if (timeouts != null)
                foreach (ITimeout timeout in timeouts)
                    cboTimeout.Items.Add(timeout);
            cboEntryState.Items.Clear();
            if (entryStates != null)
                foreach (IState state in entryStates)
                    cboEntryState.Items.Add(state);
            txtPageName.CharactersController = charactersInfo;
            mInitializing = false;
        }

        public string PageName
        {
            get { return txtPageName.Text; }
            set { txtPageName.Text = value; }
        }

        public IState EntryState
        {
            // Null when nothing is selected, or when the selected object is not an IState.
            get { return cboEntryState.SelectedItem as IState; }
            set { cboEntryState.SelectedItem = value; }
        }

        public ITimeout Timeout
        {
            get { return cboTimeout.SelectedItem as ITimeout; }
            set { cboTimeout.SelectedItem = value; }
        }

        public IPageDesigner Designer
        {
            get { return pageDesigner; }
        }

        public void SetMenuCaption(string caption)
        {
            lblMenuCaption.Text = caption;
        }

        public void SetTimoutVisible(bool visible)
        {
            lblTimeout.Visible = visible;
            cboTimeout.Visible = visible;
        }

        public void ShowBanner()
        {
            // Each call creates a new presenter bound to this editor and overwrites the field, so
            // HideBanner reaches only the one shown last.
            mContentPresenter = new ContentPresenter(this);
            mContentPresenter.Show();
        }

        public void HideBanner()
        {
            // Does nothing when no banner is shown, and the field is cleared afterwards, so a
            // second call is also a no-op.
            if (mContentPresenter != null)
            {
                mContentPresenter.Hide();
                mContentPresenter = null;
            }
        }

        /// <summary>
        /// Passes on any control change with this editor as sender, but only outside
        /// initialization.
        /// </summary>
        private void OnPageStatusChanged(object sender, EventArgs e)
        {
            if (!mInitializing && PageStatusChanged != null)
                PageStatusChanged(this, EventArgs.Empty);
        }
    }
}
