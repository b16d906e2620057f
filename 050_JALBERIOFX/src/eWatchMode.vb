Namespace JALBERIO.FX
  ''' <summary>
  ''' Monitoring is 0, the default for an unset field.
  ''' </summary>
  Public Enum eWatchMode
    Monitoring
    InstantWatching

    ' Members the callers use under these names.
    Add = 2
    HighPriorityItemFired = 3
    NormalUpdated = 4
    eWatchRead = 5
    eWatchWrite = 6
  End Enum
End Namespace
