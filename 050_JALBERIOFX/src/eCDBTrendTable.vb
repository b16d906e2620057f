' Names seven trend table sections, numbered 0 to 6 in declaration order.
Namespace JALBERIO.FX
  Public Enum eCDBTrendTable
    TrendHeader
    TrendDescriptors
    TrendVariablesInfo
    TrendStringSection
    TrendEventNotification
    TrendStartStopConditions
    TrendEventParameter
  End Enum
End Namespace
