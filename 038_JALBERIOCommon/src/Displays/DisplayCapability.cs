namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Implicit values 0 to 8; SupportsCapability and GetVisibleProfiles take these, so reordering
    /// changes their meaning for stored values.
    /// </summary>
    public enum DisplayCapability
    {
        Buttons,
        Leds,
        Pages,
        EnableConditions,
        Trends,
        Events,
        Schedulers,
        Accounts,
        MenuItems,

        // Members the callers use under these names.
        eEnablingConditions = 9,
        eFolders = 10,
        eMenu = 11,
    }
}
