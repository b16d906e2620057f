' Names four hardware resource sections, numbered 0 to 3 in order.
Namespace JALBERIO.FX
  Public Enum eCDBHWResourcesTable
    ResourcesHeader
    ResourcesDescriptors
    FieldDescription
    ResourcesCFG
  End Enum

End Namespace
