/*
 * Holds one device's event settings: the maximum stored events, the maximum displayed, whether
 * acknowledgement is managed, and the template for system events. All are set once by the internal
 * constructor and read through the IEventsConfig properties.
 */
using JALBERIO.Common.Devices;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;

class EventsConfig : IEventsConfig
{
    private int m_nMaxNumEvents;
    private int m_nMaxNumEventsToDisplay;
    private bool m_bAckManagement;
    private ILogicEvent m_oSystemEventTemplate;

    /// <summary>
    /// Values are stored as given with no range check, so the display limit may be larger than the
    /// stored limit.
    /// </summary>
    internal EventsConfig(int nMaxNumEvents, int nMaxNumEventsToDisplay, bool bAckManagement, ILogicEvent oSystemEventTemplate)
    {
        m_nMaxNumEvents = nMaxNumEvents;
        m_nMaxNumEventsToDisplay = nMaxNumEventsToDisplay;
        m_bAckManagement = bAckManagement;
        m_oSystemEventTemplate = oSystemEventTemplate;
    }

    public bool AckManagement
    {
        get { return m_bAckManagement; }
    }

    public int MaxEventsNumber
    {
        get { return m_nMaxNumEvents; }
    }

    public int MaxEventsToDisplay
    {
        get { return m_nMaxNumEventsToDisplay; }
    }

    public JALBERIO.Common.Events.ILogicEvent SystemEventTemplate
    {
        get { return m_oSystemEventTemplate; }
    }
}
