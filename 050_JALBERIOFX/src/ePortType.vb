Namespace JALBERIO.FX
  ''' <summary>
  ''' Analog is 0, the default for an unset field.
  ''' </summary>
  Public Enum ePortType
    Analog
    Digital

    ' Members the callers use under these names.
    Input = 2
    kFBlock = 3
  End Enum
End Namespace
