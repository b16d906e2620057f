/*
 * A synchronizable protocol profile over an application. It owns a list of BACnet objects that
 * callers can add to, remove from, rename, re-identify and update the mapping of. It also looks
 * objects up by id and type, writes documentation to a file, reports its measure system and
 * returns a clone.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System.Collections.Generic;
	using JALBERIO.Common.Network;
	using JALBERIO.BACnet.Core;
	using JALBERIO.Common.UoM;
	using JALBERIO.Common.Application;

	public interface IBACnetProfile : ISynchronizableProtocolProfile<IApplication>
  {
    #region Properties

    List<IFXBACnetObject> FXBACnetObjs { get; }

    IFXBACnetObject AddObject(IFXBACnetObject obj);

    bool RemoveObject(IFXBACnetObject obj);

    bool RenameObject(string name, IFXBACnetObject obj);

    void UpdateMappedObject(IFXBACnetObject obj);

    IFXBACnetObject GetObject(int id, eBACnetObjectTypes type);

    bool ChangeObjectIdentifier(int id, IFXBACnetObject obj);

		void GenerateDocumentation(string appName, string fileName);

    eMeasureSystem MeasureSystem { get; }
    IBACnetProfile Clone { get; }

    #endregion

  }
}
