namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Worker priorities of the point requests; a lower value runs first (device polling runs at 5,
    /// point polling at 10).
    /// </summary>
    public enum PollingPriority : int
    {
        Write = 0,
        Skindeployer = 1
    }

    /// <summary>
    /// Worker priority of the connection and scan requests.
    /// </summary>
    public enum eWorkerPriority : int
    {
        WORKER_STD_PRIORITY = 0
    }
}
