Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 2 in declaration order.
  ''' </summary>
  Public Enum eSimulDir
    Input
    Output
    InpOut
  End Enum
End Namespace
