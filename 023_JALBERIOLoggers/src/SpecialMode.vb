''' <summary>
''' Read or write mode recorded on each Frame, stored as 0 or 1.
''' </summary>
Public Enum SpecialMode
    Read = 0
    Write = 1
End Enum
