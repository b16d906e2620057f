/*
 * Declares the UI enumerations: operation results, window keys with fixed numeric values,
 * image-list enums holding only Count, and image positions for point kinds.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI {

  #region eResult ENUMERATIVE
  public enum eResult {
    OK,
    Cancelled,
    Failed }
  #endregion //eResult ENUMERATIVE

  #region eWindowIDs ENUM
  public enum eWindowIDs {
    KEY_WIN_DEVICE_VIEW = 0,
    KEY_WIN_PROFILE_VIEW = 1,
    KEY_WIN_DETAILS_VIEW = 2,
    KEY_WIN_WATCH_VIEW = 3,
    KEY_WIN_LOGGER = 4
  }
  #endregion //eWindowIDs ENUM

  #region UI ImageList ENUMERATIVES
  public enum eStatusBarIcons {
    Count
  }
  public enum eToolBarIcons {
    Count
  }
  #endregion //UI ImageList ENUMERATIVES

  #region DEVICE IMAGES ENUMERATIVES
  public enum eN2PointsImages {
    Input = 0,
    Output,
    Attribute,
    Generic,
    /// <summary>
    /// Count follows Generic, so its implicit value, 4, equals the number of members before it.
    /// </summary>
    Count }

  public enum eCustomPointsImages
  {
    Struct=0,
    Scheduler,
    Count
  }
  #endregion //DEVICE IMAGES ENUMERATIVES
}
