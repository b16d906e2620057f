using System.Windows.Forms;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the EnabledApplyButton event, that is raised when a user wants enabled or disabled the apply button.
    /// </summary>
    public delegate void EnabledApplyButton(bool enabled);
}
