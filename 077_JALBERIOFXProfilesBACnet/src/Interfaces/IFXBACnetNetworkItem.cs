/*
 * Describes an item as a network point. It exposes a base type, a current type and a type-override
 * flag, plus its direction, whether it is permanent or a field, and a default value as text.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System;
	using JALBERIO.Common.Types;
	using JALBERIO.Common.Objects;
	using JALBERIO.Common.Items;

	public interface IFXBACnetNetworkItem : IFXBACnetItem
	{
    #region Properties

    IType BaseType
    {
      get;
    }

    IType Type
    {
      get;
    }
    
		bool IsTypeOverride
    {
      get;
    }
    
		eDirection Direction
    {
      get;
    }

    bool Permanent
    {
      get;
    }      

    bool IsField
    {
      get;
    }

    string DefaultValue
    {
      get;
    }

    #endregion

	}
}
