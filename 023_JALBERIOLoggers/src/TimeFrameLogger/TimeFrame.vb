Namespace TimeFrameLogger
    ''' <summary>
    ''' Represents a timeframe.
    ''' </summary>
    ''' <remarks>
    ''' a timeframe breaks the logging session in time periods.
    ''' At the beginning of a session, the user can ask for all the recorded data from the beginning, to a manageable time (idle: one per -say- 2 or 3 minutes)
    ''' This timeframe also helps with memory depletion. A session may be ended before running out of memory, but timeframes are many, and more than 1 session may be interresting to record!
    ''' </remarks>
    Public Class TimeFrame

        ''' <summary>
        ''' Used as the timeframe's key when the session is saved.
        ''' </summary>
        Private mLogTime As Date
        ''' <summary>
        ''' Created with the timeframe and never replaced, so Frames is never Nothing.
        ''' </summary>
        Private mFrames As New Frames

        ''' <summary>
        ''' Creates a new TimeFrame, the timestamp is Date.Now.
        ''' </summary>
        Public Sub New()
            ' Date.Now is local time, so timestamps follow the machine clock and time zone.
            mLogTime = Date.Now
        End Sub

        ''' <summary>
        ''' Creates a new timeframe for a given date.
        ''' </summary>
        ''' <param name="logTime">The timeframe date.</param>
        Public Sub New(ByVal logTime As Date)
            ' Load uses this to restore the saved timestamp.
            mLogTime = logTime
        End Sub

        ''' <summary>
        ''' Gets the timestamp of the TimeFrame.
        ''' </summary>
        Public ReadOnly Property TimeStamp() As Date
            Get
                Return mLogTime
            End Get
        End Property

        ''' <summary>
        ''' Gets the collection of frames contained in the timeframe.
        ''' Frames should be added through the frames.add method, to update the session data sources.
        ''' </summary>
        Public ReadOnly Property Frames() As Frames
            Get
                Return mFrames
            End Get
        End Property
    End Class
End Namespace
