/*
 * Lists kinds of connection; NotConnected, being 0, is the default of an unassigned value, and the
 * trailing op and ip notes mark each remaining kind.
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
	public enum ConnectionTypes
	{
		NotConnected,
		DeviceItemConnectedToSupervisor,			// op
		DeviceItemInternallyLinked,				// op
		DeviceItemMixConnected,						// op
		NviConnectedToNvo,							// ip
		NetworkItemConnectedToDevice				// op
	}
}
