using System;
using System.Globalization;
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls
{
    /// <summary>
    /// Text box that takes only the keys of a number: digits, one decimal separator and a leading
    /// negative sign. While it shows NaNText (the value is not a number) the first accepted key
    /// replaces that text.
    /// </summary>
    public class NumericBox : TextBox
    {
        private string m_strNaNText = "NaN";

        public string NaNText
        {
            get { return m_strNaNText; }
            set { m_strNaNText = value; }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || Char.IsControl(e.KeyChar)) return;

            bool bShowsNaN = (m_strNaNText != null && m_strNaNText.Length > 0 && this.Text == m_strNaNText);
            string strText = bShowsNaN ? string.Empty : this.Text.Remove(this.SelectionStart, this.SelectionLength);
            int nCaret = bShowsNaN ? 0 : this.SelectionStart;

            if (!pIsPartialNumber(strText.Insert(nCaret, e.KeyChar.ToString())))
            {
                e.Handled = true;
                return;
            }

            if (bShowsNaN)
            {
                this.Text = string.Empty;
            }
        }

        /// <summary>
        /// True for the text of a number being typed: "-", "12.", ".5" pass, "1-2" and "1.2.3" do not.
        /// </summary>
        private bool pIsPartialNumber(string strText)
        {
            NumberFormatInfo oFormat = CultureInfo.CurrentCulture.NumberFormat;
            string strDecimalSep = oFormat.NumberDecimalSeparator;

            if (strText.StartsWith(oFormat.NegativeSign))
            {
                strText = strText.Substring(oFormat.NegativeSign.Length);
            }

            int nSep = strText.IndexOf(strDecimalSep);
            if (nSep >= 0)
            {
                if (strText.IndexOf(strDecimalSep, nSep + strDecimalSep.Length) >= 0) return false;
                strText = strText.Remove(nSep, strDecimalSep.Length);
            }

            foreach (char c in strText)
            {
                if (!Char.IsDigit(c)) return false;
            }
            return true;
        }
    }
}
