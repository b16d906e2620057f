Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 6 in declaration order.
  ''' </summary>
  Public Enum eCommand
    SimRun
    SimStep
    SimRunStep
    SimStop
    SimRestart
    SimOffline
    SimShutdown
  End Enum
End Namespace
