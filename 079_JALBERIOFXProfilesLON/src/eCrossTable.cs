/*
 * Enumerates two cross-table kinds, Standard and Extended, for this namespace.
 */
namespace JALBERIO.FX.Profiles.LON
{
	public enum eCrossTable {Standard, Extended}
}
