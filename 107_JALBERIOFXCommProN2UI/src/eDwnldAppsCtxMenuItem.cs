/*
 * Internal keys naming two context menu entries, usable only within this assembly.
 */
namespace JALBERIO.FXCommProN2.UI
{
    internal enum eDwnldAppsCtxMenuItem
    {
        KEY_CLEAR_APP_FILE,
        KEY_REMOVE_SELECTED_DEVICE
    }
}
