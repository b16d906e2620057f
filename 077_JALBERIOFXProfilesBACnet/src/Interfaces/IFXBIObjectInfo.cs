/*
 * In FXBIObjectInfo, these are the key connected to the polarity input and the polarity attribute
 * as serialized text.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments
	using Values;
	using JALBERIO.Common.Objects;
#endregion

	public interface IFXBIObjectInfo : IFXObjectInfo
  {
    #region Properties
    string RefPolarityKey
    {
      get;
    }

    string Polarity
    {
      get;
    }
    #endregion

	}
}
