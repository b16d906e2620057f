/*
 * Common read-only view of an object, all as strings: its names, id, key, parent device, and the
 * keys of items linked to its output and input.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments
	using Values;
	using JALBERIO.Common.Objects;
	using JALBERIO.Common.UoM;
#endregion

	public interface IFXObjectInfo
	{
    #region Members
    string ObjectName { get; }
    string CompleteName { get; }
    string ObjectId { get; }
    string ObjectKey { get; }
    string ParentDeviceName { get; }
    string RefOutputKey { get; }
    string RefInputKey { get; }
    #endregion

	}
}
