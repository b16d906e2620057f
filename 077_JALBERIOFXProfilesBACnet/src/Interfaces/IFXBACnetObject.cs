/*
 * A BACnet object in a profile, identified by type and integer identifier. It has flags for
 * renaming, removal, FX mapping and mapped state, and a method that sets the mapping flag. Its
 * properties can be listed for design, looked up by property identifier, or refreshed from an
 * items supplier.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System;
	using System.Collections.Generic;

	using JALBERIO.BACnet.Core;

	public interface IFXBACnetObject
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

    int Identifier
    {
      get;
    }

    bool CanBeRenamed
    {
      get;
    }

    bool CanBeRemoved
    {
      get;
    }

    bool IsFxMappable
    {
      get;
    }

    bool IsMapped
    {
      get;
    }

    #endregion

    #region Methods

    void SetMappingFlag(bool flag);

    List<FXBACnetProperty> DesignProperties
    {
      get;
    }

    FXBACnetProperty GetPropertyById(eBACnetPropertyIdentifier Id);

		void UpdateProperties(IBACnetItemsSupplier bacItmSup);

  #endregion
  }
}
