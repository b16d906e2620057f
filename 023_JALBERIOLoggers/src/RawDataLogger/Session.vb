' Turns a time-frame logging session into per-track series of timestamps and values. Series is a
' list of Serie objects, one per track, whose positions match the track indexes. Each Serie holds
' two parallel lists of times and values. GetRawData calls BuildSeries, which first creates an
' empty Serie for every track and then walks every frame group in order. Each frame's value is
' appended to the Serie at its track number, and IConvertible values are stored as Double.
Imports JALBERIO.Loggers.TimeFrameLogger

Namespace RawDataLogger

    Public Class Session
        Inherits JALBERIO.Loggers.TimeFrameLogger.Session

        Public Class Series
            Inherits CollectionBase

            Public Sub New()
                MyBase.New()
            End Sub

            Friend Sub Add(ByVal item As Serie)
                List.Add(item)
            End Sub

            Default Public ReadOnly Property Item(ByVal index As Integer) As Serie
                Get
                    Return CType(List.Item(index), Serie)
                End Get
            End Property
        End Class

        Public Class Serie
            ''' <summary>
            ''' mValues and mTimes stay the same length because only Add appends, and it appends to
            ''' both, so equal indexes pair a time with its value.
            ''' </summary>
            Private mValues As New ArrayList
            Private mTimes As New ArrayList

            Private mTrackIndex As Integer
            Friend Sub New(ByVal trackIndex As Integer)
                Me.mTrackIndex = trackIndex
            End Sub

            ''' <summary>
            ''' ToArray builds a new array on each call, so callers cannot change the stored list
            ''' through it.
            ''' </summary>
            Public ReadOnly Property Values() As Object()
                Get
                    Return mValues.ToArray(GetType(Object))
                End Get
            End Property

            Public ReadOnly Property Times() As Date()
                Get
                    Return mTimes.ToArray(GetType(Date))
                End Get
            End Property

            Friend Sub Add(ByVal time As Date, ByVal value As Object)
                mValues.Add(value)
                mTimes.Add(time)
            End Sub
            Public ReadOnly Property TrackIndex() As Integer
                Get
                    Return Me.mTrackIndex
                End Get
            End Property
        End Class

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal memoryPercent As Integer)
            MyBase.New(memoryPercent)
        End Sub

        Public Function GetRawData() As Series
            Return BuildSeries()
        End Function

        'builds the raw data from the frames data
        Private Function BuildSeries() As Series
            Dim mySeries As Serie
            Dim myRawData As New Series

            Dim i As Integer
            For i = 0 To Me.Tracks.Count - 1
                Dim trackName As String = Me.Tracks(i).Name
                Dim trackUnit As String = Me.Tracks(i).UnitOfMeasure

                ' The Serie is created and added at position i, so myRawData.Item(trackNumber)
                ' below finds the Serie for that track.
                mySeries = New Serie(i)

                myRawData.Add(mySeries)
            Next

            Dim j As Integer
            For j = 0 To Me.Frames.Count - 1
                Dim time As Date = Me.Frames.Item(j).TimeStamp
                Dim currentFrame As Frame

                For Each currentFrame In Me.Frames.Item(j).Frames
                    'get the correct track = serie
                    Dim trackNumber As Integer = currentFrame.Track
                    ' A track number outside 0 to Tracks.Count - 1, such as the -1 given to new
                    ' frames, makes Item throw ArgumentOutOfRangeException and aborts the build.
                    mySeries = myRawData.Item(trackNumber)

                    ' An Integer 5 is stored as 5.0, and a String is IConvertible too, so "3,5"
                    ' parses as 3.5 under a comma-decimal current culture, while non-numeric text
                    ' throws FormatException.
                    If TypeOf currentFrame.Value Is IConvertible Then
                        Dim currentCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
                        Dim val As Double = CType(currentFrame.Value, IConvertible).ToDouble(currentCulture)
                        mySeries.Add(time, val)
                    Else
                        ' Values that cannot convert are kept as the original object.
                        mySeries.Add(time, currentFrame.Value)
                    End If
                Next
            Next

            Return myRawData
        End Function
    End Class
End Namespace
