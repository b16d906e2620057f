/*
 * Enumerations for item change contexts, item kinds, name uniqueness scopes, plug-in roles,
 * handler results and type override grid columns.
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
	public enum ItemChangedContext
	{
		Undefined,
		/// <summary>
		/// DataType is 1 and ITEM_BEING_DELETED is 2; Image and HGT are set to 4 and 8.
		/// </summary>
		DataType,
		ITEM_BEING_DELETED,
		// Usage flags the host answers with (bits).
		Image = 4,
		HGT = 8
	}

	public enum ItemTypes
	{
		Undefined,
		DeviceApp,
		NetworkItem,
		DeviceItem,
		NativeObject,
		MacroObject,
		ObjectOutput
	}

	public enum NameUniquenessTypes
	{
		Absolute,
		OnlyNVs,
		OnlyCPs
	}

	public enum PlugInTypes
	{
		Undefined,
		Master,
		Slave,
		StandAlone
	}

	public enum ValueChangedEventHandlerReturnValues
	{
		Undefined,
		Ok,
		Error,
		LimitsOverflow,
		UserAborted,
		ItemNameDuplicated
	}

	/// <summary>
	/// Internal, having no access modifier; Count, at 3, gives the column total.
	/// </summary>
	enum TypeOverrideGridColumns
	{
		Enabled,
		Value,
		UserName,
		Count
	}
}
