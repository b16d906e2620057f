Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 2 in declaration order.
  ''' </summary>
  Public Enum eSimulDir
    Input
    Output
    InpOut

    ' Members the callers use under these names.
    NOT_DEFINED = 4
  End Enum
End Namespace
