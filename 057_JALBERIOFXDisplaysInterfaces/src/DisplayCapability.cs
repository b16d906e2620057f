namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Defines different Display Enanced Features.
    /// </summary>
    public enum DisplayCapability
    {
        /// <summary>
        /// Indicates a generic Button Support (T1 device).
        /// </summary>
        Buttons,

        /// <summary>
        /// Indicates a generic Leds Support (T1 device).
        /// </summary>
        Leds,

        /// <summary>
        /// Inidcates a generic Pages Support (T2 device).
        /// </summary>
        Pages,

        /// <summary>
        /// Indicates the support to  Enabling Conditions.
        /// </summary> 
        EnableConditions,

        /// <summary>
        /// Indicates Trends support.
        /// </summary>
        Trends,
        
        /// <summary>
        /// Indicates Events support.
        /// </summary>
        Events,

        /// <summary>
        /// Indicates the Scheduling support.
        /// </summary>
        Schedulers,

        /// <summary>
        /// I Indicates Accounts Support (password protection).
        /// </summary>
        Accounts,
        
        
        /// <summary>
        /// Indicates the Menu Support to be ued when a device supports a default menu freatures (T2 and below)
        /// </summary>
        MenuItems
    }
}
