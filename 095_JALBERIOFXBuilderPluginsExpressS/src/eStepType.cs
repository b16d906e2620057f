namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Communicated to the client which comunication channel is needed to manage the configuration/execution step
    /// For instante Configure is the respective enum value for which the skin client must display a tabbed dialog, 
    /// while for the opposite value (Interface) command/response messages must be forwarded toward the IConfigurableComponentHost.
    /// </summary>
    public enum eStepType
    {
        /// <summary>
        /// Not defined
        /// </summary>
        Unknown = 0,
        /// <summary>
        /// Styandard configuration step, a subplugin must be shown by TabbedDialog
        /// </summary>
        Configure = 10,
        /// <summary>
        /// Styandard configuration step, a subplugin/skin must be shown by TabbedDialog
        /// </summary>
        ConfigureWithSkin = 20,
        /// <summary>
        /// Indicates that a configuration engine is required
        /// </summary>
        Interface = 30,
        /// <summary>
        /// Indicates that a configuration engine is required to store the selected target device
        /// </summary>
        TragetDevice = 40,
        /// <summary>
        /// Values step by ten, leaving gaps for new step types between existing ones without
        /// renumbering persisted or transmitted values.
        /// </summary>
        HwConfiguration = 50,
        GenerateApplication = 60,
    }       
}
