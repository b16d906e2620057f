namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Defines  the available icons for custom treeview.
    /// </summary>
    public enum AccountIcon
    {
        /// <summary>
        /// Each enum starts at 0, which suggests the values are used as image indexes, so
        /// reordering members would change which icon is shown.
        /// </summary>
        Application = 0,
        User,
    }

    /// <summary>
    /// Defines the available icons for application items tree view.
    /// </summary>
    enum ApplicationItemIcon
    {
        Application = 0,
        NativeObject ,
        In,
        Out,
        Cp,
        OutputField,
        PermanentField,
        VolatileField,
        ItemsContainer,
        Device,
    }	


    /// <summary>
    /// Defines the available icons for Tree View.
    /// </summary>
    enum ButtonIcon
    {
        Application = 0,
        GenericButton ,
        TaskContainer,
        Task,
    }

    /// <summary>
    /// Defines the available icons to be used in the Enabling conditions explorer.
    /// </summary>
    public enum EnablingConditionIcon
    {
        Application = 0, 
        Condition
    }

    /// <summary>
    /// Defines  the available icon to be used in a languages explorer.
    /// </summary>
    public enum LanguageIcon
    {
        Application = 0, 
        Language, 
    }

    /// <summary>
    /// Defines  the available icon to be used in an LED Associations explorer.
    /// </summary>
    public enum LedIcon
    {
        Application = 0, 
        Standard, 
        Condition,
    }

    /// <summary>
    /// Defines new icons to be used by the custom treeview.
    /// </summary>
    enum Icon
    {
        /// <summary>
        /// Home is pinned to 1 and later members count up from it. Inserting a member shifts the
        /// numbers of every member after it.
        /// </summary>
        Application = 0,
        Home = 1,
        Page,
        Events,
        Web,
        Fax,
        Mail,
        Modem,
        Password,
        Resources,
        Sms,
        Schedulers,
        TrendConfigure,
        Trends,
        Folder,
        Folder_menu,
        Folder_menu_locked,
        Folder_locked,
        PageTimeout,
        InternalError,
        Point,
        FolderContacts,
        FolderContacts_menu,
        FolderContacts_menu_locked ,
        FolderContacts_locked,
        FolderEvents,
        FolderEvents_menu,
        FolderEvents_menu_locked,
        FolderEvents_locked,
        FolderSchedulers,
        FolderSchedulers_menu,
        FolderSchedulers_menu_locked,
        FolderSchedulers_locked ,
        FolderTrends,
        FolderTrends_menu ,
        FolderTrends_menu_locked ,
        FolderTrends_locked ,
    }

    /// <summary>
    /// Defines  the available user commands.
    /// </summary>
    public enum CommandType
    {
        /// <summary>
        /// No values are pinned here, so the numbers follow declaration order.
        /// </summary>
        Add,
        Remove,
        Copy,
        Cut,
        Paste,
        Select,
        Edit,
        Replace,
        Rename,
        Expand,
        Collapse,

        // Members the callers use under these names.
        CreateFolder,
        Delete,
        Down,
        Duplicate,
        EditPoint,
        Export,
        Load,
        MUIClick,
        MenuPageAdd,
        New,
        Preferences,
        Properties,
        RGBClick,
        Refresh,
        ReplacePoint,
        Save,
        SelectAllRGBButtons,
        SelectionChanged,
        Up,
    }
}
