Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 6 in declaration order.
  ''' </summary>
  Public Enum eCDBTrendTable
    TrendHeader
    TrendDescriptors
    TrendVariablesInfo
    TrendStringSection
    TrendEventNotification
    TrendStartStopConditions
    TrendEventParameter

    ' Members the callers use under these names.
    HeaderTable = TrendHeader
    TrendInfo = TrendHeader
    SectionsOffset = TrendDescriptors
    TrendsVariablesInfo = TrendVariablesInfo
    TrendVariableInfo = TrendVariablesInfo
    TableC = TrendStringSection
    EventTrendSection = TrendEventNotification
    StartStopConditions = TrendStartStopConditions
    StartStopCondVar = TrendStartStopConditions
    TableF = TrendEventParameter
    [Event] = TrendEventParameter
  End Enum
End Namespace
