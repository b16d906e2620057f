/*
 * Defines a three-state expand status, with None at 0 as its default, and the handler type for
 * tree grid value changes.
 */
using System.Windows.Forms;

using JALBERIO.FX.Trends;
using JALBERIO.FX.Events;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications;
using JALBERIO.FX.Application.Data;

using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.UI.AppPointPlugIn
{
    public enum ExpandedStatus
    {
		None,
		Collapsed,
		Expanded
    }

	/// <summary>
	/// C# requires each handler to assign eHandlerRetValue before it returns.
	/// </summary>
	public delegate void TreeGridValueChangedEventHandler			(TreeGrid oTreeGrid, 
																	 object oNewValue, 
																	 out ValueChangedEventHandlerReturnValues eHandlerRetValue);
}
