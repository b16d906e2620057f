/*
 * Greys out or re-enables the Close item in a form's window system menu through user32, leaving
 * the other menu items alone. On Unix both methods return without doing anything.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.UI.Forms
{
    public static class CloseButtonUtility
    {
        /// <summary>
        /// System command id of the Close item. It is passed with MF_BYCOMMAND implied, since that
        /// flag is zero, so it is read as a command id and not as a position.
        /// </summary>
        private const int SC_CLOSE = 0xF060;

        private const int MF_BYCOMMAND = 0x00000000;

        private const int MF_GRAYED = 0x00000001;

        private const int MF_ENABLED = 0x00000000;

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "GetSystemMenu", SetLastError = true)]

        private static extern int GetSystemMenu(IntPtr hWnd, int revert);

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "EnableMenuItem", SetLastError = true)]

        private static extern int EnableMenuItem(int menu, int ideEnableItem, int enable);

        public static void Disable(Form form)
        {
            // Under Mono (X11) a window has no Windows system menu and user32 is absent.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                return;

            // Reading Handle forces the window handle to be created if it does not exist yet.
            IntPtr hWnd = form.Handle;

            // Revert 0 asks for the window's own modifiable copy of the menu instead of resetting
            // it.
            int hMenu = GetSystemMenu(hWnd, 0);

            int result = EnableMenuItem(hMenu, SC_CLOSE, MF_GRAYED);

            // EnableMenuItem returns -1 when no item with this command id exists, and that case is
            // turned into an exception.
            if (result == -1)
            {
                throw new Exception("The close menu does not exist");
            }
        }

        public static void Enable(Form form)
        {
            // Under Mono (X11) a window has no Windows system menu and user32 is absent.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                return;

            IntPtr hWnd = form.Handle;

            int hMenu = GetSystemMenu(hWnd, 0);

            int result = EnableMenuItem(hMenu, SC_CLOSE, MF_ENABLED);

            if (result == -1)
            {
                throw new Exception("The close menu does not exist");
            }
        }
    }
}
