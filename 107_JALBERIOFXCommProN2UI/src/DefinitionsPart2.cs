/*
 * Lists the kinds of UI operation, a flags enum of point kinds, and the two watch tabs.
 */
using System;

namespace JALBERIO.FXCommProN2.UI {

  #region eUIOperationType
  /// <summary>
  /// Values are implicit and run from 0 in declaration order, so inserting a member shifts every
  /// later value.
  /// </summary>
  public enum eUIOperationType {
    DeviceAdd,
    DeviceRemove,
    DeviceRename,
    DeviceDetails,
    GraphicCommissioning,
    ExploreProfile,
    DeviceStatusChanged,
    PointDetails,
    PointRead,
    PointWrite,
    PointOverride,
    PointRelease,
    CustomPointEdit,
    WatchAdd,
    EveryWatchAdd,
    WatchRemove,
    EveryWatchRemove,
    WatchChangePointPoll,
    WatchSelectionChanged,
    PollingTemplatePoint,
    DefineTemplate,
    ApplyTemplate,
    RemoveTemplate,
    LoadWatchTemplate,
    SaveWatchTemplate,
    ClearWatchTemplate,
    RemoveWatchedDevice,
    ExportDeviceWatchData,
    DownloadFw,
    DownloadStdApplication,
    DownloadPlusApplication,
    UploadApplication,
    UploadTrend,
    OpenSubNet,
    CloseSubNet,
    StartApp,
    StopApp,
    AttachDevice,
    DetachDevice,
    SendTimeSynch,
    LoggerClear,
    LoggerSave,
    UI_ProfileMgr_GroupByType,
    UI_ProfileMgr_GroupByRegion,
    ShowDetailsView,
    ChangeSettings,
    CloseConnection,
    ResetSelectedFileName
  }
  #endregion //eUIOperationType

  #region eType
  [Flags]
  public enum eType {
    Input = 0x1,
    Output = 0x2,
    /// <summary>
    /// 0x3 equals Input | Output, so Attribute passes a HasFlag test for both Input and Output, and
    /// combining those two yields Attribute.
    /// </summary>
    Attribute = 0x3
  }
  #endregion //eType

  #region eWatchTabs
  public enum eWatchTabs {
    Standard,
    Custom
  }
  #endregion //eWatchTabs
}
