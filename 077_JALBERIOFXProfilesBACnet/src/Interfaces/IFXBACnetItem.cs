/*
 * Minimal read-only view of an item: name, key, and whether it can be or is linked.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	public interface IFXBACnetItem
	{
    #region Properties

    string Name
    {
      get;
    }
    
		string Key
    {
      get;
    }
    
		bool IsExplicitLinkable
    {
      get;
    }
    
		bool IsLinked
    {
      get;
    }

    #endregion

	}
}
