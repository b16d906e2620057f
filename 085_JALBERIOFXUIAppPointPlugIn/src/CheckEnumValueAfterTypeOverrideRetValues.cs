/*
 * Results of checking an enumeration value after a type override; Undefined is 0, so it is what an
 * unassigned value of this type holds.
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
	public enum CheckEnumValueAfterTypeOverrideRetValues
	{
		Undefined,
		Ok,
		MissingValue, 
		MissingName
	}
}
