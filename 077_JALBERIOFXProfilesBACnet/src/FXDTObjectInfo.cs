/*
 * Holds two keys for a DT object, daylight saving and UTC difference, which the caller resolves
 * and passes in. Unlike the BI and BO classes it looks up no connections and never assigns the
 * output or input keys.
 */
namespace JALBERIO.FX.Profiles.BACnet
{
	using System;
	using JALBERIO.Common.Objects;
  using JALBERIO.BACnet.Core;
  using JALBERIO.FX.Profiles.BACnet.Interfaces;

	[Serializable]
	internal class FXDTObjectInfo : FXObjectInfo, IFXDTObjectInfo
	{
    internal const int DAYLIGHT_SAVING_OUT_INDX	= 2;
    internal const int UTC_DIFFERENCE_OUT_INDX = 3;
    
    #region Members

    private string _daylightSavingKey = string.Empty;

    private string _UTCDifferenceKey = string.Empty;

    #endregion

    #region Constructor

    /// <summary>
    /// Null or empty keys are stored unchanged.
    /// </summary>
    internal FXDTObjectInfo(
      INativeObject obj,
      string daylightSavingKey,
      string UTCDifferenceKey)
      : base(obj)
    {
      _daylightSavingKey = daylightSavingKey;
      _UTCDifferenceKey = UTCDifferenceKey;
    }

    #endregion

    #region Properties

    string IFXDTObjectInfo.RefDaylightSavingKey
    {
      get { return _daylightSavingKey; }
    }

    string IFXDTObjectInfo.RefUTCDifferenceKey
    {
      get { return _UTCDifferenceKey; }
    }
    #endregion
  }



}
