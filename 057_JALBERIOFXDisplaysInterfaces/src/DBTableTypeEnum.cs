namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Defines all the possible DB types for an Gardevio display application
    /// </summary>
    public enum DBTableTypeEnum
    {
        /// <summary>
        ///     The Blink Table
        /// </summary>
        BlinkTable,
        /// <summary>
        ///     The context Table
        /// </summary>
        ContexTable,
        /// <summary>
        ///     The alarm Table
        /// </summary>
        AlarmTable,
        /// <summary>
        ///     The decode logic Table
        /// </summary>
        DecodeLogicTable,
        /// <summary>
        ///     The invalid N1 Table
        /// </summary>
        InvalidN1Table,
        /// <summary>
        ///     The invalid N2 Table
        /// </summary>
        InvalidN2Table,
        /// <summary>
        ///     The invalid N4 Table
        /// </summary>
        InvalidN4Table,
        /// <summary>
        ///     The invalid floating point Table
        /// </summary>
        InvalidFloatingTable,
        /// <summary>
        ///     The setup Table
        /// </summary>
        SetupTable,
        /// <summary>
        ///     The text area
        /// </summary>
        TextArea,
        /// <summary>
        ///     The application table
        /// </summary>
        ApplicationTable,
        /// <summary>
        ///     The folder area
        /// </summary>
        FolderArea,
        /// <summary>
        ///     The enable condition
        /// </summary>
        EnableCondition,
        /// <summary>
        ///     The page area
        /// </summary>
        PageArea,
        /// <summary>
        ///     The data point N1
        /// </summary>
        DataPointN1,
        /// <summary>
        ///     The data point N2
        /// </summary>
        DataPointN2,
        /// <summary>
        ///     The data point N4
        /// </summary>
        DataPointN4,
        /// <summary>
        ///     The data point float
        /// </summary>
        DataPointFloat,
        /// <summary>
        ///     The data point logic
        /// </summary>
        DataPointLogic,
        /// <summary>
        ///     The data point preference
        /// </summary>
        DataPointPreference,
        /// <summary>
        ///     The data point system
        /// </summary>
        DataPointSystem,
        /// <summary>
        ///     The data point string
        /// </summary>
        DataPointString,
        /// <summary>
        ///     The events area
        /// </summary>
        EventsArea,
        /// <summary>
        ///     The led area
        /// </summary>
        LedArea,
        /// <summary>
        ///     The account area
        /// </summary>
        AccountArea,
        /// <summary>
        ///     The buttons area
        /// </summary>
        ButtonsArea,
        /// <summary>
        ///     The multiple buttons area
        /// </summary>
        MultipleButtonsArea,
        /// <summary>
        ///     The language area
        /// </summary>
        LanguageArea,
        /// <summary>
        ///     The system strings area
        /// </summary>
        SystemStringsArea,
        /// <summary>
        ///     The resource area
        /// </summary>
        ResourceArea,
        /// <summary>
        ///     The event menu area
        /// </summary>
        EventMenuArea,
        /// <summary>
        ///     The trend area
        /// </summary>
        TrendArea,
        /// <summary>
        ///     The device area
        /// </summary>
        DeviceArea
    }
}
