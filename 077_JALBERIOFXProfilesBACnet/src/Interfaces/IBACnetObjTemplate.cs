/*
 * Describes a BACnet object template by name, object type, icon and a Makeable flag, all
 * read-only.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System;

	using JALBERIO.BACnet.Core;

	public interface IBACnetObjTemplate
	{
    #region Properties

    string Name
    {
      get;
    }

    eBACnetObjectTypes Type
    {
      get;
    }

    string Icon
    {
      get;
    }

    bool Makeable
    {
      get;
    }	
		
    #endregion
	}
}
