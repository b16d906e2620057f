using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Behaviors for the button selector that is used as a dialog when a Button Selector 
    /// control property is being set in the properties window
    /// </summary>
    internal interface IButtonSelector
    {
        /// <summary>
        /// When the dialog is displayed, the buttons to display in the tree view are set using this 
        /// method.
        /// </summary>
        /// <param name="displayApplication">The DisplayApplication that 
        /// contains the buttons.</param>
        void SetContent(IDisplayApplication displayApplication);

        /// <summary>
        /// Before the dialog is displayed, this can be used to select the 
        /// items in the list
        /// </summary>
        GenericSet<IButton> SelectedButtons { get; set; }

        /// <summary>
        /// The caller reads SelectedButtons after this returns to get the user's choice.
        /// </summary>
        System.Windows.Forms.DialogResult ShowDialog();
    }
}
