/*
 * Dialog that edits the label and read-only flag of a date or time point: OnShowDialog fills the
 * controls before the base dialog runs, text changes drive IsValid, and OK writes the controls
 * back.
 */
using JALBERIO.Common.Displays.Points;
using System;
using System.Windows.Forms;


namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class DateTimePointEditor : PointEditor
    {
        #region Construction

        public DateTimePointEditor()
        {
            InitializeComponent();
        }

        #endregion

        #region Methods

        protected override DialogResult OnShowDialog()
        {
            // Must run before InitializeView and btnOk_Click, which both read mPoint; the cast
            // throws InvalidCastException if the point's data is not a date-time point.
            mPoint = (IDateTimeDataPoint) Point.DataPoint;
            InitializeView();
            return base.OnShowDialog();
        }

        private void InitializeView()
        {
            Text = IsDateMode ? "Edit date point" : "Edit time point";

            txtPointName.Text = mPoint.PointLabel;
            txtPointName.CharactersController = Display.CharactersInfo;
            txtPointName.MaxLength = Display.MaxStringLength;

            chkReadOnly.Checked = mPoint.ReadOnly;
        }

        #endregion

        #region Properties

        private bool IsDateMode
        {
            // Any type other than Date, time included, selects the time caption.
            get { return Point.Type.Id == PointTypeEnum.Date;  }
        }

        #endregion

        #region Event handlers

        private void txtPointName_TextChanged(object sender, EventArgs e)
        {
            // Empty text makes IsValid false; passing null to SetError clears the shown message.
            IsValid = !string.IsNullOrEmpty(txtPointName.Text);

            if (!IsValid)
                errProvider.SetError(txtPointName, "Please provide a point name");
            else
                errProvider.SetError(txtPointName, null);
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            mPoint.PointLabel = txtPointName.Text;
            mPoint.ReadOnly = chkReadOnly.Checked;
        }
        #endregion

        #region Fields

        private IDateTimeDataPoint mPoint;

        #endregion
    }
}
