using System.Collections.Generic;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the GetUIProfile event.
    /// </summary>
    public delegate void GetUIProfile(List<JALBERIOGridRow> rows);
}
