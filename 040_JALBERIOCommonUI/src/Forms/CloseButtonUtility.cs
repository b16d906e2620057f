/*
 * Greys out or re-enables the Close command in a form's system menu through user32; both methods
 * fetch the menu, set the SC_CLOSE item's state and throw if that item is absent.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace JALBERIO.Common.UI.Forms
{
    /// <summary>
    /// Utility to disable and enable the close button functionality.
    /// </summary>
    public static class CloseButtonUtility
    {
        private const int SC_CLOSE = 0xf060;
        private const int MF_BYCOMMAND = 0x00000000;
        private const int MF_GRAYED = 0x00000001;
        /// <summary>
        /// MF_ENABLED and MF_BYCOMMAND are both zero, so MF_GRAYED or MF_ENABLED alone still
        /// selects the item by command ID.
        /// </summary>
        private const int MF_ENABLED = 0x00000000;

        [DllImport("user32.dll", SetLastError = true)]
        static extern int GetSystemMenu(IntPtr hWnd, int revert);
        [DllImport("user32.dll", SetLastError = true)]
        static extern int EnableMenuItem(int menu, int ideEnableItem, int enable);

        public static void Disable(Form form)
        {
            IntPtr windowHandle = form.Handle;
            // A revert argument of 0 returns the current system menu instead of resetting it to
            // the default.
            int systemMienu = GetSystemMenu(windowHandle, 0);
            int disableMenu = EnableMenuItem(systemMienu, SC_CLOSE, MF_GRAYED);
            // EnableMenuItem returns the item's previous state, or -1 when the menu has no
            // SC_CLOSE item.
            if (disableMenu == -1)
                throw new Exception("The close menu does not exist");
        }
        public static void Enable(Form form)
        {
            IntPtr windowHandle = form.Handle;
            int systemMenu = GetSystemMenu(windowHandle, 0);
            int menuEnableFlag = EnableMenuItem(systemMenu, SC_CLOSE, MF_ENABLED);
            if (menuEnableFlag == -1)
                throw new Exception("The close menu does not exist");
        }
    }
}
