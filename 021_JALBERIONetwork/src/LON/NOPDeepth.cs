namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Values in increasing order of how far the no-op travels.
    /// </summary>
    public enum NOPDeepth { QUEUE_ONLY , TOUCH_ENGINE , TOUCH_NETWORK , TOUCH_DEVICE ,
        
        
        
        }; // deepth : 0 (only netIF queque) , 1 (only Neuron) , 2 (only network) , 3 ( only device :whole path)
}
