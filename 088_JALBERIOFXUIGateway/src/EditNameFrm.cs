/*
 * A small dialog, pre-filled with the current name; OK closes it only when the text is not blank,
 * and Cancel closes it through the designer's DialogResult.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// Asks for a new name; NewValue holds it after OK.
    /// </summary>
    public partial class EditNameFrm : Form
    {
        public EditNameFrm(string strValue)
        {
            InitializeComponent();
            txtName.Text = strValue;
        }

        public string NewValue
        {
            get { return txtName.Text; }
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            // Whitespace-only text keeps the dialog open. NewValue still returns the untrimmed
            // text.
            if (txtName.Text.Trim().Length == 0)
                return;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
