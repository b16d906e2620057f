/*
 * Captures, at construction, where a BI object's data comes from. It keeps the caller's output
 * key, resolves the remote-value input (through its state field) and the polarity input into
 * connected network item keys, and stores the polarity attribute as serialized text. Nothing here
 * changes these fields after the constructor; the explicit IFXBIObjectInfo properties and the base
 * keys read them back.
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
	internal class FXBIObjectInfo : FXObjectInfo, IFXBIObjectInfo
  {
    #region Consts

    // BI Design Symbol Inputs

    internal const int EFFECTIVE_LOGIC_OUT_INDX = 2;

    // BI Inputs
    private const int REMOTE_VALUE_INP_INDX = 0;
    /// <summary>
    /// Index 2 in the inputs list; POLARITY_ATT_INDX is also 2 but indexes the attributes, a
    /// separate collection.
    /// </summary>
    private const int POLARITY_INP_INDX = 2;

    // BI Attributes
    private const int POLARITY_ATT_INDX = 2;

    // BI DataLink Field Inputs
    private const int STATE_FIELD_INP_INDX = 1;

    #endregion

    #region Members

    private string _refPolarityKey = string.Empty;

    private string _polarity = string.Empty;

    #endregion

    #region Constructor

    internal FXBIObjectInfo(
      INativeObject obj,
      string refOutputKey)
      : base(obj)
    {
      _refOutputKey = refOutputKey;
      
      // Passes a field index as well as the input index, so the lookup follows field 1 of input 0
      // rather than the input alone.
      _refInputKey = ConnectionParser.GetConnectedNetworkItemKey(obj, REMOTE_VALUE_INP_INDX, STATE_FIELD_INP_INDX, eDirection.Input);

      // Polarity is followed from the polarity input, in the same direction as the remote-value
      // lookup just above.
      _refPolarityKey = ConnectionParser.GetConnectedNetworkItemKey(obj, POLARITY_INP_INDX, eDirection.Input);

      _polarity = obj.Attributes[POLARITY_ATT_INDX].Value.Serialize();
    }


    #endregion

    #region Properties

    string IFXBIObjectInfo.RefPolarityKey
    {
      get { return _refPolarityKey; }
    }

    string IFXBIObjectInfo.Polarity
    {
      get { return _polarity; }
    }
    
    #endregion
  }
}
