/*
 * Key event arguments that also carry the UIElement the key press applies to, handed to the base
 * class's key data.
 */
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public class UIElementKeyPressEventArgs : KeyEventArgs
    {
        private UIElement mElement;

        public UIElementKeyPressEventArgs(Keys keys, UIElement element)
            :base(keys)
        {
            mElement = element;
        }

        public UIElement UIElement
        {
            get { return mElement; }
        }
    }
}
