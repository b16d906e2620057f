/*
 * Holds two fixed limits for folder enabling conditions: how many conditions may exist and how
 * many states each may have. Both are set once through the internal constructor and are only read
 * afterwards. The constants give XML node and attribute names for these limits and for
 * enabling-condition entries.
 */
using System;


using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;

namespace JALBERIO.FX.Displays.Folders
{
  [Serializable]
  public class EnableConditionsInfo : IEnableConditionsInfo
  {
    #region XML const

    /// <summary>
    /// Element name for the limits; the two A_ constants name its attributes.
    /// </summary>
    public const string ENABLECONDITIONSINFO_NODE    = "EnableConditionsInfo";

    public const string A_ENABLECONDITIONSINFO_MAX_EC = "MaxEnablingConditions";
    public const string A_ENABLECONDITIONSINFO_MAX_EC_STATES = "MaxEnablingConditionStates";

    /// <summary>
    /// Names for the list of enabling conditions and for each entry's name, folder ID, item key,
    /// SNVT and values.
    /// </summary>
    public const string APD_ENABLING_CONDITIONS = "EnablingConditions";
    public const string APD_ENABLING_CONDITION = "EnablingCondition";
    public const string APD_ENABLING_CONDITION_NAME = "Name";
    public const string APD_ENABLING_CONDITION_FOLDERID = "FolderID";
    public const string APD_ENABLING_CONDITION_APPITEMID = "AppItemKey";
    public const string APD_ENABLING_CONDITION_APPITEM_SNVT = "SNVT";
    public const string APD_ENABLING_CONDITION_STATUSES = "Values";


    #endregion

    #region attribites

    int _maxEnablingConditions;
    int _maxEnablingConditionStates;

    #endregion

    /// <summary>
    /// Values are stored as given, with no range check.
    /// </summary>
    internal EnableConditionsInfo(int     maxConditions,
                                  int     maxStates)
    {
      _maxEnablingConditions =  maxConditions;
      _maxEnablingConditionStates = maxStates;
    }
    #region IEnableConditionsInfo Members

    public int MaxEnablingConditions
    {
      get { return _maxEnablingConditions; }
    }

    public int MaxEnablingConditionStates
    {
      get { return _maxEnablingConditionStates; }
    }

    #endregion

  }
}
