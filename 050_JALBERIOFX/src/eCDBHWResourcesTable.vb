Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 3 in declaration order.
  ''' </summary>
  Public Enum eCDBHWResourcesTable
    ResourcesHeader
    ResourcesDescriptors
    FieldDescription
    ResourcesCFG

    ' Members the callers use under these names.
    ResourcesCfgHeader = ResourcesHeader
    ResourcesList = ResourcesDescriptors
    ResourcesConfig = ResourcesCFG
  End Enum

End Namespace
