' Holds one logged value with its track number and read or write mode. The mode is fixed when the
' frame is built, while the value can be set publicly. The track can be changed only inside the
' assembly, through SetTrack.
Namespace TimeFrameLogger
    Public Class Frame
        ''' <summary>
        ''' RawDataLogger.Session uses this number as the index of the Serie that receives the
        ''' value.
        ''' </summary>
        Private mTrack As Integer
        Private mSpecialMode As SpecialMode

        Private mValue As Object

        Friend Sub New(ByVal track As Integer, ByVal mode As SpecialMode, ByVal value As Object)
            Me.mTrack = track
            Me.mSpecialMode = mode
            Me.mValue = value
        End Sub

        Public Property Value() As Object
            Get
                Return mValue
            End Get
            Set(ByVal Value As Object)
                mValue = Value
            End Set
        End Property

        Public ReadOnly Property SpecialMode() As SpecialMode
            Get
                Return Me.mSpecialMode
            End Get
        End Property

        Public ReadOnly Property Track() As Integer
            Get
                Return Me.mTrack
            End Get
        End Property

        ''' <summary>
        ''' Lets the assembly replace the -1 track set by Frames.Add.
        ''' </summary>
        Friend Sub SetTrack(ByVal value As Integer)
            mTrack = value
        End Sub
    End Class
End Namespace
