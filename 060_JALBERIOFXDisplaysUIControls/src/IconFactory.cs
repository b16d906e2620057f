using System.Drawing;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.FX.Displays.UI.Controls.Resources.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Image keys of the buttons and LEDs: the display name, then the item name.
    /// </summary>
    internal static class IconFactory
    {
        public static string GetButtonKey(IDisplay display, IApplicationButton button)
        {
            return display.Name + "_" + button.Name;
        }

        public static string GetLedKey(IDisplay display, IApplicationLed led)
        {
            return display.Name + "_" + led.Name;
        }

        /// <summary>
        /// The icon of the button as an image; null when the display has none for it.
        /// </summary>
        public static Image GetButtonIcon(IDisplay display, IApplicationButton button)
        {
            System.Drawing.Icon icon = ButtonImages.ResourceManager.GetObject(GetButtonKey(display, button)) as System.Drawing.Icon;
            return icon != null ? icon.ToBitmap() : null;
        }
    }

    internal enum TreeViewIcon
    {
        AccountLevel = 0,
        Page = 2,
        Point = 20,
    }
}
