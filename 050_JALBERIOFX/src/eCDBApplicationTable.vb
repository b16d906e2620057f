' Numbers the application tables 0 to 24 and tags members 0 to 20 with text labels through
' EnumAttribute.
Imports JALBERIO.Common.Utilities

Namespace JALBERIO.FX
  Public Enum eCDBApplicationTable

    ''' <summary>
    ''' Values are implicit here, starting at 0 and rising by one through AreaTable at 20.
    ''' </summary>
    <EnumAttribute("Header of Application")> StandaloneHeader
    <EnumAttribute("StandalonePointers")> StandalonePointers
    <EnumAttribute("Objects Table")> ObjectsTable
    <EnumAttribute("NV Definition Table")> NVsTable
    <EnumAttribute("CP Definition Table")> CPsTable
    <EnumAttribute("N2 Points Table")> N2CrossTable
    <EnumAttribute("LON Table")> LONCrossTable
    <EnumAttribute("CP Values Table")> CPsValuesTable
    ''' <summary>
    ''' This member shares its label with StandaloneHeader, so the label alone does not tell the two
    ''' apart.
    ''' </summary>
    <EnumAttribute("Header of Application")> DistributedHeader
    <EnumAttribute("DistributedPointers")> DistributedPointers
    <EnumAttribute("DeviceAddressTable")> DeviceAddressTable
    <EnumAttribute("DescriptorsTable")> DescriptorsTable
    <EnumAttribute("GlobalRefTable")> GlobalRefTable
    <EnumAttribute("ArrayStructTable")> ArrayStructTable
    <EnumAttribute("ExtendedArea")> ExtendedHeader
    <EnumAttribute("DescriptorHeader")> DescriptorHeader
    <EnumAttribute("GlobalDescriptorsArea")> GlobalDescriptor
    <EnumAttribute("GlobalFixedArea")> GlobalFixed
    <EnumAttribute("GlobalVariableArea")> GlobalVariable
    <EnumAttribute("AreaDescriptor")> AreaDescriptor
    <EnumAttribute("AreaTable")> AreaTable

    ' Members the callers use under these names.
    ExtLibraryTable = 21
    ''' <summary>
    ''' The explicit values 21 to 24 continue straight after AreaTable at 20, leaving no gap in the
    ''' numbering.
    ''' </summary>
    ExtComTable = 22
    ExtApplicationTable = 23
    ExtProgTable = 24
  End Enum

End Namespace
