/*
 * Signature of grid cell handlers, as for the grid's OnCellDblClick event.
 */
namespace JALBERIO.UI.UserControls.TableDataGridView
{
    public delegate void JALBERIOGridCellEventHandler(object sender, JALBERIOGridCellEventArgs e);
}
