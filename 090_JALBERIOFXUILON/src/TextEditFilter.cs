using System;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.LON
{
    /// <summary>
    /// Keeps the self-documentation separators (@ | # ;) out of the names and descriptions typed
    /// or pasted into a text box, since the self-documentation strings are split on them.
    /// </summary>
    public static class TextEditFilter
    {
        static readonly char[] m_aReservedChars = new char[] { '@', '|', '#', ';' };

        public static void OnKeyPress(object sender, KeyPressEventArgs e)
        {
            if (Array.IndexOf(m_aReservedChars, e.KeyChar) >= 0)
                e.Handled = true;
        }

        public static void OnTextChange(object sender, EventArgs e)
        {
            TextBoxBase oTextBox = sender as TextBoxBase;
            if (oTextBox == null || oTextBox.Text.IndexOfAny(m_aReservedChars) < 0)
                return;
            int nSelection = oTextBox.SelectionStart;
            oTextBox.Text = String.Join("", oTextBox.Text.Split(m_aReservedChars));
            oTextBox.SelectionStart = Math.Min(nSelection, oTextBox.Text.Length);
        }
    }
}
