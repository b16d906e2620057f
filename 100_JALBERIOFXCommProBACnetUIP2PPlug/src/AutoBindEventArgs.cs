/*
 * Event arguments carrying one read-only flag, set at construction and exposed as AutoBindDevice
 * to handlers.
 */
using System;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    public class AutoBindEventArgs : EventArgs
    {
        private bool _auto;

        public AutoBindEventArgs(bool auto)
        {
            _auto = auto;
        }
        public bool AutoBindDevice
        {
            get
            {
                return _auto;
            }
        }
    }
}
