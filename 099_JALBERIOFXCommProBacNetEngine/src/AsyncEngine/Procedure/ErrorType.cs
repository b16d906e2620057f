namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Results of the steps of a download; Resp_OK is the driver's "no error".
    /// </summary>
    public enum ErrorType
    {
        Resp_OK = 0,
        Resp_StartDownLoadSeqError,
        Resp_ExecTimeOut,
        Resp_ObjectAccessError
    }
}
