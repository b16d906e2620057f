Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 2 in declaration order.
  ''' </summary>
  Public Enum eCDBEventTable
    EventHeader
    EventDescriptors
    EventDescriptionTable

    ' Members the callers use under these names.
    EventHeaderTable = EventHeader
    EventsHeader = EventHeader
    EventDescriptionTables = EventDescriptionTable
    Events = EventDescriptionTable
  End Enum

End Namespace
