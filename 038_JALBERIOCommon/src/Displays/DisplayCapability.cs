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
        eSchedulers = Schedulers,
        eEnablingConditions = 9,
        eFolders = 10,
        eButtons = Buttons,
        eMenu = 11,
        eAccounts = Accounts,
        eEvents = Events,
        eTrends = Trends,
        Navigation = Pages,
        Button = Buttons,
        Led = Leds,
    }
}
