/*
 * Gives the two self-documentation separator kinds fixed integer values, 35 and 124.
 */
namespace JALBERIO.FX.Profiles.LON
{
	public enum eSelfDocumentationSeparator {Manufacturer = 35, ProfileDefined = 124}
}
