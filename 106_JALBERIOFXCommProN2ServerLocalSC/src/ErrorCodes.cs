namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
    /// <summary>
    /// Link and modem error codes of the serial link, in the error-code layout of N2Exception.
    /// </summary>
    public enum ErrorCodes
    {
        COMM_PORT_READ_TIMEOUT = N2Exception.ERROR_FLAG | N2Exception.SUB_TYPE_LINK | N2Exception.LINK_RX_TIMEOUT,
        MODEM_NO_CARRIER = N2Exception.DIAL_UP_NO_CARRIER,
        MODEM_BUSY = N2Exception.DIAL_UP_BUSY,
        MODEM_ERROR = N2Exception.DIAL_UP_ERROR,
        MODEM_NO_DIAL_TONE = N2Exception.DIAL_UP_NO_DIAL_TONE
    }
}
