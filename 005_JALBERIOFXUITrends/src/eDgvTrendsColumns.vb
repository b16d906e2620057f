' Eight column keys, each tied by EnumAttribute to a text; values run 0 to 7 in declared order, so
' reordering members changes their numbers.
Imports JALBERIO.Common.Utilities

Friend Enum eDgvTrendsColumns

    <EnumAttribute("Point Name")>
    PointName

    <EnumAttribute("Data Type")>
    DataType

    <EnumAttribute("Unit of Measure")>
    UnitofMeausure

    <EnumAttribute("User Name")>
    UserName

    <EnumAttribute("Trend Mode")>
    TrendMode

    <EnumAttribute("Sample Period [min]")>
    SamplePeriod

    <EnumAttribute("Start Condition")>
    StartCondition

    <EnumAttribute("Stop Condition")>
    StopCondition

End Enum
