' Names the event table sections, numbered 0 to 2: header, descriptors and description table.
Namespace JALBERIO.FX
  Public Enum eCDBEventTable
    EventHeader
    EventDescriptors
    EventDescriptionTable
  End Enum

End Namespace
