namespace JALBERIO.Common.Events
{
    /// <summary>
    /// System event raised by the trends; its states carry the trend notifications.
    /// </summary>
    public interface ITrendEvent : ILogicEvent
    {
    }
}
