' Names two printer event sections, using the same member names as eCDBWebEventTable.
Namespace JALBERIO.FX
  Public Enum eCDBPrinterEventTable
    WebEventHeader
    WebEventDescriptors
  End Enum
End Namespace
