/*
 * Numbers the columns of the point grid, from Name at 0 to Trend at 7, so Count, placed last,
 * equals 8, the column total.
 */
using System;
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
	public enum AppPointGridCells
	{
		Name,
		Type,
		TypeOverride,
		Unit,
		Permanent,
		Value,
		Event,
		Trend,
		Count
	}
}
