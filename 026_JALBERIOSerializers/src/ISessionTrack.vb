''' <summary>
''' Enumerator for both track infos and track enumerations if any
''' </summary>
Public Interface ISessionTrack
    Inherits IEnumerable
    Inherits IEnumerator

    ''' <summary>
    ''' Gets the track informations
    ''' </summary>
    ReadOnly Property TrackData() As Collections.Specialized.NameValueCollection

    ''' <summary>
    ''' Gets the Track Enumerations
    ''' </summary>
    ReadOnly Property TrackEnums() As Collections.Specialized.NameValueCollection
End Interface
