namespace JALBERIO.FXCommProN2.Plugin
{
    /// <summary>
    /// Worker priorities of the requests a plug-in queues through IN2ClientPlugin.EnqueueWorkerRequest;
    /// a lower value runs first, as with the client's own requests (writes 0, reads 1).
    /// </summary>
    public static class IN2PluginBehavior
    {
        public const int WorkerPriorityHigh = 0;
        public const int WorkerPriorityNormal = 1;
    }
}
