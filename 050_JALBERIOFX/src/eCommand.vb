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

    ' Members the callers use under these names.
    CMD_OBJPROC = 7
    Pause = 8
  End Enum
End Namespace
