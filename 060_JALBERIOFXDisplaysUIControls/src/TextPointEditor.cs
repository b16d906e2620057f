/*
 * Edits a data point's label text in a dialog. Each time the dialog opens, the text box is loaded
 * with the display's character rules, its maximum length and the current label. Typing keeps an
 * error marker in step with empty text, and OK writes the text back to the label.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class TextPointEditor : PointEditor
    {
        public TextPointEditor()
        {
            InitializeComponent();
        }

        protected override DialogResult OnShowDialog()
        {
            // The view is loaded before the base shows the dialog, so each showing starts from the
            // point's current label.
            InitializeView();
            return base.OnShowDialog();
        }

        private void InitializeView()
        {
            txtPointText.CharactersController = Display.CharactersInfo;
            txtPointText.MaxLength = Display.MaxStringLength;
            txtPointText.Text = Point.DataPoint.PointLabel;

            // An empty existing label leaves OK disabled from the start.
            btnOk.Enabled = txtPointText.Text.Length > 0;
        }

        private void txtPointText_TextChanged(object sender, EventArgs e)
        {
            IsValid = (txtPointText.Text.Length > 0);

            if (!IsValid)
                errProvider.SetError(txtPointText, "Please provide a text");
            else
                errProvider.SetError(txtPointText, null);
        }

        protected override void OnProcessOk()
        {
            // The label is written before base processing, so base code sees the new value.
            Point.DataPoint.PointLabel = txtPointText.Text;
            base.OnProcessOk();
        }
    }
}
