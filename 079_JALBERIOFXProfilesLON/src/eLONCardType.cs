/*
 * Lists card type values, with NotPresent as the final member.
 */
namespace JALBERIO.FX.Profiles.LON
{
	public enum eLONCardType {MasterDisplay, FX05, FX06, FX10, FX15_16, NotPresent}
}
