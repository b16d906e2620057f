/*
 * Identifies the four view windows, network, profile, details and watch, numbered 0 to 3.
 */
namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Window identifiers.
   /// </summary>
   public enum eWindowIDs
   {
      KEY_WIN_NETWORK_VIEW,
      KEY_WIN_PROFILE_VIEW,
      KEY_WIN_DETAILS_VIEW,
      KEY_WIN_WATCH_VIEW
   }
}
