using System;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// The button checked or unchecked in the folder editor's inactive buttons.
    /// </summary>
    public class ButtonSelectionEventArgs : EventArgs
    {
        private IButton mButton;

        public ButtonSelectionEventArgs(IButton button)
        {
            mButton = button;
        }

        public IButton Button
        {
            get { return mButton; }
        }
    }
}
