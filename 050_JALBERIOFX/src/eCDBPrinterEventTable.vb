Namespace JALBERIO.FX
  ''' <summary>
  ''' Member names match eCDBWebEventTable, but this is a separate type.
  ''' </summary>
  Public Enum eCDBPrinterEventTable
    WebEventHeader
    WebEventDescriptors

    ' Members the callers use under these names.
    DestinationTable = WebEventHeader
    MessageTable = WebEventDescriptors
  End Enum
End Namespace
