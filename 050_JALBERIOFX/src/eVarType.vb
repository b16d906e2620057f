Namespace JALBERIO.FX
  ''' <summary>
  ''' NV is 0, the default for an unset field.
  ''' </summary>
  Public Enum eVarType
    NV
    CP

    ' Members the callers use under these names.
    NETWORK_ITEM = 2
    UNDEFINED = 3
  End Enum
End Namespace
