''' <summary>
''' Enumerates the time frames of a loaded session; each frame exposes its TimeStamp and its
''' rows through Frames.
''' </summary>
Public Interface ISessionTimeFrame
    Inherits IEnumerable
    Inherits IEnumerator

    ''' <summary>
    ''' Get the Time frame TimeStamp.
    ''' </summary>
    ReadOnly Property TimeStamp() As Date

    ''' <summary>
    ''' Gets the content of the time frame
    ''' </summary>
    ''' <seealso cref="ISessionTimeFrame.Frames">Contains the required frames data</seealso>
    ReadOnly Property Frames() As System.Data.DataTable

End Interface
