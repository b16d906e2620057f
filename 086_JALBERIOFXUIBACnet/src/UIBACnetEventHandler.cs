using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Common.UI;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the UIPropertiechanged event, that is raised when a propertie in the UI Bacnet was changed
    /// </summary>
    /// <param name="sender">The object that invoked the UIPropertiesChanged event.</param>
    /// <param name="e">The arguments that contain the changed row.</param>
    public delegate void UIBACnetEventHandler(object sender, RowEventArgs e);
}
