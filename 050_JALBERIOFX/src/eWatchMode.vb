Namespace JALBERIO.FX
  ''' <summary>
  ''' Monitoring is 0, the default for an unset field.
  ''' </summary>
  Public Enum eWatchMode
    Monitoring
    InstantWatching
  End Enum
End Namespace
