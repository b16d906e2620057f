' Names two web event sections: header 0 and descriptors 1.
Namespace JALBERIO.FX
  Public Enum eCDBWebEventTable
    WebEventHeader
    WebEventDescriptors
  End Enum
End Namespace
