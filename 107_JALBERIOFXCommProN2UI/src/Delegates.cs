/*
 * Callback signatures for a boolean settings result, a point paired with its operation kind, and a
 * message string.
 */
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.UI
{
    public delegate void SettingsCallback(bool result);
    public delegate void PointHasChangedValueCallBack(ICommProN2Point point, eUIOperationType operation);
    public delegate void LogThisMessageCallback(string Message);
}
