namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Values in increasing order of how far the no-op travels.
    /// </summary>
    public enum NOPDeepth { QUEUE_ONLY , TOUCH_ENGINE , TOUCH_NETWORK , TOUCH_DEVICE ,
        Echo = QUEUE_ONLY , None = QUEUE_ONLY ,
        ProtocolStack_level = TOUCH_ENGINE , Native = TOUCH_ENGINE ,
        CommunicationProcessor_level = TOUCH_NETWORK , Internal = TOUCH_NETWORK ,
        Enhanced_LON_NOP = TOUCH_DEVICE , Ping = TOUCH_DEVICE , Embedded = TOUCH_DEVICE }; // deepth : 0 (only netIF queque) , 1 (only Neuron) , 2 (only network) , 3 ( only device :whole path)
}
