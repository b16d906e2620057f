using System;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the ChangePropertyState event, that is raised when value very on UI Bacnet Object.
    /// </summary>
    public delegate void ChangePropertyState(JALBERIOGridRow uiProp, object value, IState state);
}
