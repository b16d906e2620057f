/*
 * User control that shows one application LED: its name in a label and the names of its conditions
 * in a list. Setting ApplicationLed updates both views and then raises SourceChanged. SetContents
 * only stores the application. ShowBanner creates and shows a ContentPresenter for the control,
 * and HideBanner hides and releases it.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Leds;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Shows the LED selected and the conditions that light it.
    /// </summary>
    public partial class ApplicationLedEditor : UserControl, IApplicationLedEditor
    {
        private IDisplayApplication mApplication;
        private IApplicationLed mLed;
        private ContentPresenter mContentPresenter;

        public ApplicationLedEditor()
        {
            InitializeComponent();
        }

        public event EventHandler SourceChanged;

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void SetContents(IDisplayApplication application)
        {
            mApplication = application;
        }

        public IApplicationLed ApplicationLed
        {
            get { return mLed; }
            set
            {
                mLed = value;
                // A null LED empties the label and, through UpdateAssociationText, the condition
                // list before listeners are notified.
                lblLed.Text = value != null ? value.Name : "";
                UpdateAssociationText();
                if (SourceChanged != null)
                    SourceChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Lists the conditions of the LED, one a line.
        /// </summary>
        public void UpdateAssociationText()
        {
            lstConditions.Items.Clear();
            if (mLed == null) return;
            foreach (ILedCondition condition in mLed.LedConditions)
                lstConditions.Items.Add(condition.Name);
        }

        /// <summary>
        /// Each call creates a new presenter and overwrites the field, so HideBanner reaches only
        /// the latest one.
        /// </summary>
        public void ShowBanner()
        {
            mContentPresenter = new ContentPresenter(this);
            mContentPresenter.Show();
        }

        public void HideBanner()
        {
            // HideBanner does nothing when no banner is shown, and clearing the field makes a
            // second call a no-op.
            if (mContentPresenter != null)
            {
                mContentPresenter.Hide();
                mContentPresenter = null;
            }
        }
    }
}
