/*
 * Lets an object switch to a given measure system and reset it again.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
  using JALBERIO.Common.UoM;

  public interface IUoMDependentObject
  {
		void SetUnitOfMeausure(eMeasureSystem measureSystem);

		void ResetUnitOfMeausure();
  }
}
