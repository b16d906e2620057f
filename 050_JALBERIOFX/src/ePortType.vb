Namespace JALBERIO.FX
  ''' <summary>
  ''' Analog is 0, the default for an unset field.
  ''' </summary>
  Public Enum ePortType
    Analog
    Digital
  End Enum
End Namespace
