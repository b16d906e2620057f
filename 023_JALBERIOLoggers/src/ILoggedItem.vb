''' <summary>
''' Logged item identified by a string key, which can be read and set.
''' </summary>
Public Interface ILoggedItem
    Property Key() As String
End Interface
