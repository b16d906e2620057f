using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the IsAlternateSchedule event, that is raised when a group of objects must removed.
    /// This event checks if a schedule is an alternate schedule.
    /// </summary>
    public delegate bool IsAlternateSchedule(IFXBACnetObject fxBacObj);
}
