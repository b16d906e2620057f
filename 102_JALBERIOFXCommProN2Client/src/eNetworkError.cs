/*
 * Network failure keys for opening or closing a port and for connecting, disconnecting, direct or
 * dial-up connections.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eNetworkError
    {
        KEY_NET_ERROR_FAIL_OPEN_PORT,
        KEY_NET_ERROR_FAIL_CLOSE_PORT,
        KEY_NET_ERROR_FAIL_CONNECT,
        KEY_NET_ERROR_FAIL_DISCONNECT,
        KEY_NET_ERROR_FAIL_DIR_CONN,
        KEY_NET_ERROR_FAIL_DIALUP_CONN,
    }
}
