/*
 * Captures, at construction, a BO object's links. It keeps the caller's output key, takes the key
 * connected to the disable input as its input key, resolves the key connected to the polarity
 * input, and stores the polarity attribute as serialized text. Nothing here changes these fields
 * after the constructor; the explicit IFXBOObjectInfo properties and the base keys expose them.
 */
namespace JALBERIO.FX.Profiles.BACnet
{
#region Using Statments
  using System;
  using Values;
  using JALBERIO.Common.Objects;
  using JALBERIO.Common.Utilities;
  using JALBERIO.Common.Items;
  using JALBERIO.Common.Types;
  using JALBERIO.Common.UoM;
  using JALBERIO.BACnet.Core;



  using JALBERIO.Common.Exceptions;
  using JALBERIO.Common.Network;
  using JALBERIO.Common.Application;
  using JALBERIO.FX.Profiles.BACnet.Interfaces;

  #endregion

  [Serializable]
	internal class FXBOObjectInfo : FXObjectInfo, IFXBOObjectInfo
  {
    #region Consts

    // BO Design Symbol Inputs

    internal const int LOGIC_OUTPUT_OUT_INDX = 2;

    // BO Inputs

    private const int DISABLE_INP_INDX = 3;

    private const int POLARITY_INP_INDX = 2;

    // BO Attributes

    private const int POLARITY_ATT_INDX = 1;
    #endregion

    #region Members
    
    private string _refPolarityKey = string.Empty;

    private string _polarity = string.Empty;

    #endregion

    #region Constructor

    internal FXBOObjectInfo(
      INativeObject obj,
      string refOutputKey)
      : base(obj)
    {
      _refOutputKey = refOutputKey;

      // Unlike the BI class, the input key comes from the disable input at index 3, with no field
      // index.
      _refInputKey = ConnectionParser.GetConnectedNetworkItemKey(obj, DISABLE_INP_INDX, eDirection.Input);

      // As on a binary input, polarity is followed in the pointing-to direction.
      _refPolarityKey = ConnectionParser.GetConnectedNetworkItemKey(obj, POLARITY_INP_INDX, eDirection.Input);

      // Polarity is at attribute index 1 here, not 2 as on the BI class.
      _polarity = obj.Attributes[POLARITY_ATT_INDX].Value.Serialize();
    }
    


    #endregion

    #region Properties

    string IFXBOObjectInfo.RefPolarityKey
    {
      get { return _refPolarityKey; }
    }

    string IFXBOObjectInfo.Polarity
    {
      get { return _polarity; }
    }
    
    #endregion
  }
}
