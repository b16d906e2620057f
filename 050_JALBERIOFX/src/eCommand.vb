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
    CMD_RUN = SimRun
    CMD_STEP = SimStep
    CMD_STOP = SimStop
    Run = SimRun
    [Step] = SimStep
    [Stop] = SimStop
    Halt = SimStop
    CMD_OBJPROC = 7
    Pause = 8
  End Enum
End Namespace
