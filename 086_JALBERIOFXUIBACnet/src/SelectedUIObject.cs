using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    ///  A delegate that is implemented by all the methods that handle the SelectedUIObject event, that is raised when the selected object changed
    /// </summary>
    public delegate void SelectedUIObject(JALBERIOGridRow selectedObject);
}
