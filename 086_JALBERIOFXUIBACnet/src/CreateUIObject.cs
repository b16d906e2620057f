using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the CreateUIObject event, that is raised when an object is create by the System's category.
    /// </summary>
    public delegate void CreateUIObject(JALBERIOGridRow row);
}
