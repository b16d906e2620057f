Namespace JALBERIO.FX
  ''' <summary>
  ''' NV is 0, the default for an unset field.
  ''' </summary>
  Public Enum eVarType
    NV
    CP
  End Enum
End Namespace
