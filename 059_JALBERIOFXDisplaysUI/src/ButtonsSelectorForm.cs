/*
 * Dialog that wraps a ButtonsSelector control behind IButtonSelector. SetContent loads the
 * application into the selector, and SelectedButtons reads and writes straight through to it. The
 * OK button is enabled only while the selector reports IsValid, which is checked after loading and
 * again on every selection change.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Dialog picking the physical buttons of a new application button; OK only for a valid
    /// combination.
    /// </summary>
    internal partial class ButtonsSelectorForm : Form, IButtonSelector
    {
        public ButtonsSelectorForm()
        {
            InitializeComponent();
        }

        public void SetContent(IDisplayApplication displayApplication)
        {
            buttonsSelector.SetContent(displayApplication);
            btnOk.Enabled = buttonsSelector.IsValid;
        }

        public GenericSet<IButton> SelectedButtons
        {
            get { return buttonsSelector.SelectedButtons; }
            set { buttonsSelector.SelectedButtons = value; }
        }

        private void buttonsSelector_ButtonSelectionChanged(object sender, EventArgs e)
        {
            btnOk.Enabled = buttonsSelector.IsValid;
        }
    }
}
