Namespace JALBERIO.FX
  ''' <summary>
  ''' NV is 0, the default for an unset field.
  ''' </summary>
  Public Enum eVarType
    NV
    CP

    ' Members the callers use under these names.
    DEVICE_NV = NV
    DEVICE_CP = CP
    Volatile = NV
    Persistant = CP
    NETWORK_ITEM = 2
    UNDEFINED = 3
  End Enum
End Namespace
