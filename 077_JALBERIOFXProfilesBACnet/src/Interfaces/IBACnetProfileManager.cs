/*
 * Creates, loads, synchronizes and updates BACnet profiles, creates objects by type and lists
 * object templates. It builds item suppliers either from an application or from a network profile
 * together with an XML element and a builder object.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System.Collections.Generic;

	using JALBERIO.Common.Network;
	using JALBERIO.BACnet.Core;
	using JALBERIO.Common.UoM;
	using JALBERIO.Common.Application;

	public interface IBACnetProfileManager
	{
    #region Properties
    /// <summary>
    /// The unit system of the profiles the manager's user creates and shows.
    /// </summary>
    MeasureSystem MeasureSystem { get; set; }
    #endregion

    #region Methods
    IBACnetProfile Create(eMeasureSystem ms);
    void Synchronize(IBACnetProfile profile, IApplication application);
    IFXBACnetObject CreateObject(eBACnetObjectTypes type);

    List<IBACnetObjTemplate> GetObjsTemplate { get; }

    IBACnetItemsSupplier BuildItemsSupplier(IApplication application);

    /// <summary>
    /// typeBuilder is typed as object, so the compiler checks nothing about what is passed.
    /// </summary>
    IBACnetItemsSupplier BuildItemsSupplier(INetworkProfile netProfile, System.Xml.XmlElement bacnetInfo, object typeBuilder);
    IBACnetProfile Load(System.Xml.XmlElement el);
    void Update(IBACnetProfile profile, string appName, string deviceName);
    #endregion
  }
}
