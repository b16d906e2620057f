using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Defines the part of a date/time value being edited.
    /// </summary>
    enum DateTimeMode
    {
        Date = 0,
        Time,
    }

    /// <summary>
    /// Defines how a command is invoked.
    /// </summary>
    enum InvokeMode
    {
        Default = 0,
        NoPreview,
    }

    /// <summary>
    /// Defines the categories of nodes listed in an explorer.
    /// </summary>
    [Flags]
    public enum NodeCategories
    {
        /// <summary>
        /// Each member is a distinct bit, so several categories can be combined in one value. New
        /// members need the next power of two, which is 128.
        /// </summary>
        None = 0,
        VolatileApplicationItem = 1,
        PermanentApplicationItem = 2,
        DeviceItem = 4,
        FictiousPermanentDeviceItem = 8,
        ObjectOutput = 16,
        LogicItems = 32,
        Page = 64,
    }

    /// <summary>
    /// Defines which kind of elements can be selected in a point/page selector.
    /// </summary>
    [Flags]
    public enum PointPageSelectionModes
    {
        None = 0,
        Page = 1,
        ApplicationPoint = 2,
        DevicePoint = 4,
        /// <summary>
        /// PointsAndPages is 7 and Points is 6. Both are unions of the single flags above.
        /// </summary>
        PointsAndPages = Page | ApplicationPoint | DevicePoint,
        Points = ApplicationPoint | DevicePoint,
    }

    /// <summary>
    /// Defines the point types that can be placed on a page.
    /// </summary>
    [Flags]
    public enum PointTypes
    {
        /// <summary>
        /// These are bit flags, so a single value can combine several point types, for example Text
        /// | Date.
        /// </summary>
        None = 0,
        Control = 1,
        Text = 2,
        IconAndImages = 4,
        Date = 8,
        Time = 16,
        Preference = 32,
        System = 64,
    }

    /// <summary>
    /// Defines the starting view of a points explorer.
    /// </summary>
    public enum PointView
    {
        Application = 0,
        Device,
    }

    /// <summary>
    /// Defines the kind of element chosen by the user.
    /// </summary>
    public enum SelectorChoice
    {
        /// <summary>
        /// None is 0, so a selector that has no choice set reports None.
        /// </summary>
        None = 0,
        Page,
        DevicePoint,
        ApplicationPoint,
    }

    /// <summary>
    /// Defines the special features of an application.
    /// </summary>
    public enum SpecialFeatures
    {
        Events = 0,
        Trends,
        Schedulers,
    }

    /// <summary>
    /// Defines the working modes of an explorer.
    /// </summary>
    public enum WorkMode
    {
        /// <summary>
        /// The numbers follow declaration order, so new modes should be appended at the end.
        /// </summary>
        FoldersAndPages = 0,
        ButtonAssociation,
        LedAssociation,
        EnablingConditions,
        FoldersAndPagesReplace,
    }
}
