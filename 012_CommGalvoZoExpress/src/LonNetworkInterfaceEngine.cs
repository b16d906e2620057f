/*
 * Defines an idle/busy UI status, icon indexes for active or absent plug-ins, and
 * connected/disconnected interface icon names.
 */
using System.Windows.Forms;

namespace CommGalvoZoExpress
{
    public enum UIStatus
    {
        IDLE,
        BUSY_WAIT
    }

    public struct PlugInInfoExtended
    {
        public int iconIndexPlugInActive;

        public int iconIndexNoPlugIn;
    }

    internal enum IconNames
    {
        INTERFACE_CONNECTED,
        INTERFACE_DISCONNECTED
    }
}
