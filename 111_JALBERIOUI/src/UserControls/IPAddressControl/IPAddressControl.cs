/*
 * Edits an IPv4 address in four borderless text boxes separated by three dot labels, all placed by
 * OnLayout. Each box keeps its index in Tag, which lets the shared key and text handlers find the
 * neighbouring box. Field_KeyPress lets in only digits that keep the value at or below 255 and
 * moves focus on a dot, space or backspace. Field_TextChanged moves on from a full field and
 * raises the control's own TextChanged. Text joins the four fields into one address and splits an
 * address back into them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.IPAddressControl
{
    /// <summary>
    /// Edits a dotted IPv4 address in four fields of 0..255. Text reads and writes the whole address
    /// ("" while every field is empty, an empty field reads 0); a '.' moves to the next field.
    /// </summary>
    [Designer(typeof(IPAddressControlDesigner))]
    public class IPAddressControl : UserControl
    {
        /// <summary>
        /// This count sizes both arrays, every loop and the layout arithmetic.
        /// </summary>
        private const int K_FIELDS = 4;

        private TextBox[] m_oFields = new TextBox[K_FIELDS];
        /// <summary>
        /// There is one dot between each pair of fields, so there are three dots for four fields.
        /// </summary>
        private Label[] m_oDots = new Label[K_FIELDS - 1];

        public IPAddressControl()
        {
            this.SuspendLayout();
            this.BackColor = SystemColors.Window;
            this.BorderStyle = BorderStyle.Fixed3D;

            for (int i = 0; i < K_FIELDS; i++)
            {
                TextBox oField = new TextBox();
                oField.BorderStyle = BorderStyle.None;
                oField.MaxLength = 3;
                oField.TextAlign = HorizontalAlignment.Center;
                oField.Tag = i;
                oField.KeyPress += new KeyPressEventHandler(Field_KeyPress);
                oField.TextChanged += new EventHandler(Field_TextChanged);
                m_oFields[i] = oField;
                this.Controls.Add(oField);

                if (i < K_FIELDS - 1)
                {
                    Label oDot = new Label();
                    oDot.AutoSize = false;
                    oDot.Text = ".";
                    oDot.TextAlign = ContentAlignment.MiddleCenter;
                    oDot.BackColor = Color.Transparent;
                    m_oDots[i] = oDot;
                    this.Controls.Add(oDot);
                }
            }
            // The starting size is set while layout is suspended, so the first layout uses the
            // final client size.
            this.Size = this.GetPreferredSize(Size.Empty);
            this.ResumeLayout(true);
        }

        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get
            {
                bool bEmpty = true;
                string[] strParts = new string[K_FIELDS];
                for (int i = 0; i < K_FIELDS; i++)
                {
                    strParts[i] = (m_oFields[i].Text.Length == 0) ? "0" : m_oFields[i].Text;
                    if (m_oFields[i].Text.Length > 0) bEmpty = false;
                }
                return bEmpty ? string.Empty : string.Join(".", strParts);
            }
            set
            {
                // Parts past the fourth are ignored, and a missing or non-byte part empties its
                // field: "10.0.300" gives "10", "0", "" and "", and "007" comes back as "7".
                string[] strParts = (value == null) ? new string[0] : value.Split('.');
                for (int i = 0; i < K_FIELDS; i++)
                {
                    byte bValue;
                    if (i < strParts.Length && byte.TryParse(strParts[i].Trim(), out bValue))
                        m_oFields[i].Text = bValue.ToString();
                    else
                        m_oFields[i].Text = string.Empty;
                }
                // Each field's change has already raised TextChanged, but this raises it again, so
                // it fires even when no field changed.
                this.OnTextChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Distance from the top of the control to the base line of the fields' text.
        /// </summary>
        public int Baseline
        {
            get
            {
                FontFamily oFamily = this.Font.FontFamily;
                // The font's cell ascent is scaled to its pixel height, multiplying before
                // dividing: a height of 15 with an ascent of 1800 and a line spacing of 2000 gives
                // 13.
                int nAscent = this.Font.Height * oFamily.GetCellAscent(this.Font.Style) / oFamily.GetLineSpacing(this.Font.Style);
                return m_oFields[0].Top + nAscent;
            }
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            // Each field is sized for three digits plus 4 pixels, and each dot gets its own width.
            Size oDigits = TextRenderer.MeasureText("888", this.Font);
            Size oDot = TextRenderer.MeasureText(".", this.Font);
            // The outer size less the client size is the width of the Fixed3D border; it is added
            // to both the width and the height.
            int nBorder = this.Size.Width - this.ClientSize.Width;
            return new Size(K_FIELDS * (oDigits.Width + 4) + (K_FIELDS - 1) * oDot.Width + nBorder,
                oDigits.Height + 6 + nBorder);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            // The size follows the font only under AutoSize, but the fields are placed again in
            // every case.
            if (this.AutoSize) this.Size = this.GetPreferredSize(Size.Empty);
            this.PerformLayout();
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);

            int nDotWidth = TextRenderer.MeasureText(".", this.Font).Width;
            // The fields share whatever width the dots leave: a client width of 100 with 4-pixel
            // dots gives (100 - 12) / 4 = 22. Any pixels left over stay empty on the right, and
            // Math.Max keeps the width at least 1.
            int nFieldWidth = Math.Max(1, (this.ClientSize.Width - (K_FIELDS - 1) * nDotWidth) / K_FIELDS);
            int nFieldHeight = m_oFields[0].PreferredHeight;
            // This centres the row of fields vertically and never puts it above the top edge.
            int nTop = Math.Max(0, (this.ClientSize.Height - nFieldHeight) / 2);
            int nX = 0;

            for (int i = 0; i < K_FIELDS; i++)
            {
                m_oFields[i].SetBounds(nX, nTop, nFieldWidth, nFieldHeight);
                nX += nFieldWidth;
                if (i < K_FIELDS - 1)
                {
                    m_oDots[i].SetBounds(nX, nTop, nDotWidth, nFieldHeight);
                    nX += nDotWidth;
                }
            }
        }

        private void Field_KeyPress(object sender, KeyPressEventArgs e)
        {
            TextBox oField = (TextBox)sender;
            int nIndex = (int)oField.Tag;

            if (e.KeyChar == '.' || e.KeyChar == ' ')
            {
                // The dot closes a field that holds a number and goes on to the next one.
                e.Handled = true;
                // The key is always swallowed, so no dot or space ever enters a field. It moves on
                // only from a field that is not empty, has nothing selected and is not the last
                // field.
                if (oField.Text.Length > 0 && oField.SelectionLength == 0 && nIndex < K_FIELDS - 1)
                {
                    m_oFields[nIndex + 1].Focus();
                    m_oFields[nIndex + 1].SelectAll();
                }
                return;
            }
            if (e.KeyChar == '\b')
            {
                // Backspace in an empty field goes back to the previous one.
                if (oField.Text.Length == 0 && nIndex > 0)
                {
                    e.Handled = true;
                    m_oFields[nIndex - 1].Focus();
                    m_oFields[nIndex - 1].SelectionStart = m_oFields[nIndex - 1].Text.Length;
                }
                // Backspace in a field that holds text is not handled here, so the text box
                // deletes as usual.
                return;
            }
            if (!Char.IsDigit(e.KeyChar))
            {
                e.Handled = true;
                return;
            }

            // This builds the text the field would hold once the key replaces the selection: "25"
            // plus "6" at the end gives "256", which is refused, while typing "0" over a selected
            // "5" gives "20", which is kept.
            string strNew = oField.Text.Remove(oField.SelectionStart, oField.SelectionLength)
                .Insert(oField.SelectionStart, e.KeyChar.ToString());
            // The length is checked first, so int.Parse only ever sees one to three digits.
            if (strNew.Length > 3 || int.Parse(strNew) > 255)
            {
                e.Handled = true;
            }
        }

        private void Field_TextChanged(object sender, EventArgs e)
        {
            TextBox oField = (TextBox)sender;
            int nIndex = (int)oField.Tag;

            // A full field moves on by itself, as the dot would.
            if (oField.Focused && oField.Text.Length == 3 && nIndex < K_FIELDS - 1)
            {
                // The Focused check means only typing moves on, not the Text setter filling the
                // fields.
                m_oFields[nIndex + 1].Focus();
                m_oFields[nIndex + 1].SelectAll();
            }
            // Any change in any field raises the control's TextChanged, so setting Text can raise
            // it up to five times.
            this.OnTextChanged(EventArgs.Empty);
        }
    }
}
