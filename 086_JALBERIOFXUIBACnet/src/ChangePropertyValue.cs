using System;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the ChangePropertyValue event, that is raised when value very on UI Bacnet Object.
    /// </summary>
    public delegate void ChangePropertyValue(JALBERIOGridRow uiProp, object value, bool writable);
}
