/*
 * Text box that rejects typed characters the assigned ICharactersInfo does not support, showing a
 * native error balloon tip instead, and that can also act as a DataGridView editing control.
 * PasswordType drives both sides: Visible lets every character through and clears a style bit in
 * CreateParams, while NotVisible keeps the base style and filters input. Setting PasswordType
 * recreates the window handle so the changed style is applied. When the control is hosted in a
 * grid, each text change marks the current cell dirty.
 */
namespace JALBERIO.FX.Displays.UI.Controls
{
    using System;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.ComponentModel;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Accounts;

    public class DisplayTextbox : TextBox, IDataGridViewEditingControl
    {
        #region Platform invoke

        /// <summary>
        /// Mirrors the native balloon-tip structure field by field; the two strings are marshalled
        /// as wide-character pointers for the duration of the SendMessage call.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct EDITBALLOONTIP
        {
            public int cbStruct;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string pszTitle;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string pszText;
            public int ttiIcon;
        }

        const uint EM_SHOWBALLOONTIP = 0x1503;
        const uint EM_HIDEBALLOONTIP = 0x1504;

        /// <summary>
        /// Icon values for ttiIcon; ShowErrorInternal passes TTI_ERROR.
        /// </summary>
        const int TTI_NONE = 0;
        const int TTI_INFO = 1;
        const int TTI_WARNING = 2;
        const int TTI_ERROR = 3;

        #endregion

        #region Fields

        private int mDefaultStyle;

        private ICharactersInfo mCharInfo;
        /// <summary>
        /// With the default NotVisible mode, key presses go through the character filter whenever
        /// CharactersController is set.
        /// </summary>
        private AccountPasswordTypeEnum mFilterMode = AccountPasswordTypeEnum.NotVisible;
        private bool mShowError = true;

        #endregion

        #region Constructor

        public DisplayTextbox()
        {
            mDefaultStyle = base.CreateParams.Style;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets/sets the <see cref="AccountPasswordTypeEnum"/> mode.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AccountPasswordTypeEnum PasswordType
        {
            get
            {
                return this.mFilterMode;
            }
            set
            {
                this.mFilterMode = value;
                // RecreateHandle rebuilds the native window, which rereads CreateParams, so the
                // new style takes effect at once.
                RecreateHandle();
            }
        }

        /// <summary>
        /// Shows/hides an error, if it occurs a non-supported character.
        /// </summary>
        public bool ShowError
        {
            get
            {
                return mShowError;
            }
            set
            {
                mShowError = value;
            }
        }

        /// <summary>
        /// Gets/sets the <see cref="ICharactersInfo"/> component.
        /// </summary>
        public ICharactersInfo CharactersController
        {
            get
            {
                return mCharInfo;
            }
            set
            {
                mCharInfo = value;
            }
        }

        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams parameters = base.CreateParams;

                switch (this.PasswordType)
                {
                    // NotVisible rebuilds the style from the base value; enum values other than
                    // the two listed return the base parameters unchanged.
                    case AccountPasswordTypeEnum.NotVisible:
                        parameters.Style = base.CreateParams.Style;
                        break;
                    case AccountPasswordTypeEnum.Visible:
                        // Clears the numeric-only style bit on the native edit window in Visible mode;
                        // NotVisible keeps the base style.
                        parameters.Style &= ~0x2000;
                        break;
                }
                return parameters;
            }
        }

        #endregion

        #region Overrides

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (this.PasswordType == AccountPasswordTypeEnum.Visible)
            {
                //// don't filter because we want all characters
                base.OnKeyPress(e);
                return;
            }

            // Without a controller there is nothing to check against, so every key is accepted.
            if (mCharInfo == null)
                base.OnKeyPress(e);
            else
            {
                // Control characters such as Backspace always pass, so editing keys keep working
                // whatever the controller supports.
                if (mCharInfo.Supports(e.KeyChar) || Char.IsControl(e.KeyChar))
                    base.OnKeyPress(e);
                else
                {
                    // E.g. if Supports('#') returns false, a balloon reads "'#' is not supported
                    // by the display." and Handled = true keeps '#' out of the text.
                    ShowErrorInternal(string.Format("'{0}' is not supported by the display.", e.KeyChar.ToString()));
                    e.Handled = true;
                }
            }
        }

        void ShowErrorInternal(string message)
        {
            EDITBALLOONTIP tip = new EDITBALLOONTIP();

            // cbStruct must hold the marshalled size, which the native control reads to validate
            // the structure.
            tip.cbStruct = Marshal.SizeOf(typeof(EDITBALLOONTIP));
            tip.pszTitle = "Invalid character";
            tip.pszText = message;
            tip.ttiIcon = TTI_ERROR;

            // Reading Handle creates the native window if it does not exist yet.
            SendMessage(this.Handle, EM_SHOWBALLOONTIP, 0, ref tip);
        }

        [DllImport("user32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        private static extern int SendMessage(IntPtr hWnd, uint msg, int data, [In] ref EDITBALLOONTIP id);

        #endregion

        #region IDataGridViewEditingControl Members
        private DataGridView dataGridView;
        private bool hasChanged;
        private int rowIndex = 0;

        /// <summary>
        /// Only the back colour, font and fore colour are copied from the cell style.
        /// </summary>
        public void ApplyCellStyleToEditingControl(System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle)
        {
            this.BackColor = dataGridViewCellStyle.BackColor;
            this.Font = dataGridViewCellStyle.Font;
            this.ForeColor = dataGridViewCellStyle.ForeColor;
        }

        public System.Windows.Forms.DataGridView EditingControlDataGridView
        {
            get { return dataGridView; }
            set { dataGridView = value; }
        }

        public object EditingControlFormattedValue
        {
            get { return this.Text; }
            // A non-null value that is not a string makes this cast throw.
            set { this.Text = (string)value; }
        }

        public int EditingControlRowIndex
        {
            get { return rowIndex; }
            set { rowIndex = value; }
        }

        public bool EditingControlValueChanged
        {
            get { return hasChanged; }
            set { hasChanged = value; }
        }

        /// <summary>
        /// When the grid claims the key (such as an arrow that moves between cells) this returns
        /// false so the grid handles it; every other key stays with the text box.
        /// </summary>
        public bool EditingControlWantsInputKey(System.Windows.Forms.Keys keyData, bool dataGridViewWantsInputKey)
        {
            if (dataGridViewWantsInputKey)
                return false;

            //// allow all input
            return true;
        }

        public System.Windows.Forms.Cursor EditingPanelCursor
        {
            get { return this.Cursor; }
        }

        /// <summary>
        /// Returns the raw text for every context; no parsing or formatting is done here.
        /// </summary>
        public object GetEditingControlFormattedValue(System.Windows.Forms.DataGridViewDataErrorContexts context)
        {
            return this.Text;
        }

        public void PrepareEditingControlForEdit(bool selectAll)
        {
            if (selectAll)
                this.SelectAll();
        }

        public bool RepositionEditingControlOnValueChange
        {
            get { return false; }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            // Outside a grid the override only raises TextChanged; inside one, the flag and the
            // dirty notification let the grid know an edit is pending.
            if (this.EditingControlDataGridView != null)
            {
                this.hasChanged = true;
                //// raise CellValueChanged and CellDirtyStateChanged event
                this.EditingControlDataGridView.NotifyCurrentCellDirty(true);
            }
            base.OnTextChanged(e);
        }

        #endregion

    }
}
