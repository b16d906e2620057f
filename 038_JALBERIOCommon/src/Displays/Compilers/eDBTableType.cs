namespace JALBERIO.Common.Displays.Compilers
{
    public enum eDBTableType
    {
        /// <summary>
        /// Only the first value is explicit, so values run 0 to 32 in declaration order; inserting
        /// or reordering members changes every later table index.
        /// </summary>
        BlinkTable = 0,
        ContexTable,
        AlarmTable,
        DecodeLogicTable,
        InvalidN1Table,
        InvalidN2Table,
        InvalidN4Table,
        InvalidFloatingTable,
        SetupTable,
        TextArea,
        ApplicationTable,
        FolderArea,
        EnableCondition,
        PageArea,
        DataPointN1,
        DataPointN2,
        DataPointN4,
        DataPointFloat,
        DataPointLogic,
        DataPointPreference,
        DataPointSystem,
        DataPointString,
        EventsArea,
        LedArea,
        AccountArea,
        ButtonsArea,
        MultipleButtonsArea,
        LanguageArea,
        SystemStringsArea,
        ResourceArea,
        EventMenuArea,
        TrendArea,
        DeviceArea
    }
}
