/*
 * Base modal dialog of the point editors. ShowDialog(application, point) stores both values and
 * then calls the virtual OnShowDialog, so subclasses can prepare their fields before the form
 * appears. Clicking OK runs the virtual OnProcessOk. Because the button's DialogResult is OK, the
 * form then closes with that result. Subclasses set IsValid to switch the OK button on and off.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Base dialog of the point editors: OK and Cancel, the point and its application, validity.
    /// </summary>
    public partial class PointEditor : Form, IPointView
    {
        private IDisplayApplication mApplication;
        private IPoint mPoint;
        private bool mIsValid = true;
        private bool mIsInitializing = false;

        public PointEditor()
        {
            InitializeComponent();
        }

        public DialogResult ShowDialog(IDisplayApplication application, IPoint point)
        {
            // Stored before OnShowDialog runs, so overrides and the protected properties already
            // see the point and its application.
            mApplication = application;
            mPoint = point;
            return OnShowDialog();
        }

        protected IDisplayApplication Application
        {
            get { return mApplication; }
        }

        protected IDisplay Display
        {
            // Needs a prior ShowDialog(application, point) with a non-null application; otherwise
            // this throws NullReferenceException.
            get { return mApplication.Display; }
        }

        protected IPoint Point
        {
            get { return mPoint; }
        }

        /// <summary>
        /// OK is enabled only while the input is valid.
        /// </summary>
        protected bool IsValid
        {
            get { return mIsValid; }
            set
            {
                mIsValid = value;
                // Keeps the OK button enabled exactly while the input is valid.
                btnOk.Enabled = value;
            }
        }

        protected bool IsInitializing
        {
            get { return mIsInitializing; }
            set { mIsInitializing = value; }
        }

        protected virtual DialogResult OnShowDialog()
        {
            return ShowDialog();
        }

        protected virtual void OnProcessOk()
        {
        }

        private void btnOkBase_Click(object sender, EventArgs e)
        {
            // Runs before the form closes through btnOk's DialogResult, so subclasses write their
            // values back here.
            OnProcessOk();
        }
    }
}
