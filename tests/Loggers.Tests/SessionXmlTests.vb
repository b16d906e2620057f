Imports System.IO
Imports JALBERIO.Loggers
Imports JALBERIO.Loggers.TimeFrameLogger
Imports JALBERIO.Serializers
Imports Xunit

Public Class SessionXmlTests

    ''' <summary>
    ''' A minimal logged item that carries only a settable key, which is all ILoggedItem requires.
    ''' </summary>
    Private Class Watch
        Implements ILoggedItem

        Private mKey As String

        Public Sub New(ByVal key As String)
            mKey = key
        End Sub

        Public Property Key() As String Implements ILoggedItem.Key
            Get
                Return mKey
            End Get
            Set(ByVal value As String)
                mKey = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Logs two time frames of a numeric and an enumerated item, the way the simulator's logger does.
    ''' </summary>
    Private Shared Function LogSession() As Session
        ' No track is added directly. The test relies on the first time frame having given the
        ' session one track per item, in the order the items were added, before Tracks(0) and
        ' Tracks(1) are named.
        Dim session As New Session()
        Dim temperature As New Watch("AI1")
        Dim fan As New Watch("BO2")

        ' The milliseconds in the timestamp let the round trip be checked to the tick.
        Dim first As New TimeFrame(New Date(2024, 3, 1, 10, 0, 0, 250))
        first.Frames.Add(temperature, SpecialMode.Read, 21.5)
        first.Frames.Add(fan, SpecialMode.Write, 1)
        session.Frames.Add(first)

        With session.Tracks(0)
            .Name = "Room temperature"
            .Info = "Sheet1"
            .UnitOfMeasure = "°C"
        End With
        With session.Tracks(1)
            .Name = "Fan"
            .Info = "Sheet1"
            .UnitOfMeasure = ""
            .Enumerates.Add("Off", 0)
            .Enumerates.Add("On", 1)
        End With

        Dim second As New TimeFrame(New Date(2024, 3, 1, 10, 0, 1, 250))
        ' These items are added in the reverse order from the first frame. The removal test shows
        ' each frame keeps the item's track regardless of its position.
        second.Frames.Add(fan, SpecialMode.Write, 0)
        second.Frames.Add(temperature, SpecialMode.Read, 22.25)
        session.Frames.Add(second)

        session.ApplicationId = 42
        session.Infos = "FX07 test application"
        Return session
    End Function

    Private Shared Function TempFile() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    End Function

    <Fact>
    Public Sub SavedSessionLoadsBackEqual()
        Dim file As String = TempFile()
        Try
            Dim saved As Session = LogSession()
            ' The serializer must be set before Save or Load. Both sessions use one over the same
            ' file.
            saved.Serializer = New XmlSerializer(file)
            saved.Save()

            Dim loaded As New Session()
            loaded.Serializer = New XmlSerializer(file)
            loaded.Load()

            Assert.Equal(42, loaded.ApplicationId)
            Assert.Equal("FX07 test application", loaded.Infos)

            Assert.Equal(2, loaded.Tracks.Count)
            For i As Integer = 0 To 1
                Dim expected As Track = saved.Tracks(i)
                Dim actual As Track = loaded.Tracks(i)
                Assert.Equal(expected.Name, actual.Name)
                Assert.Equal(expected.Info, actual.Info)
                Assert.Equal(expected.UnitOfMeasure, actual.UnitOfMeasure)
                Assert.Equal(expected.SpecialMode, actual.SpecialMode)
            Next
            Assert.False(loaded.Tracks(0).HasEnums)
            Assert.Equal(2, loaded.Tracks(1).Enumerates.Count)
            Assert.Equal("On", loaded.Tracks(1).Enumerates(1).Name)
            Assert.Equal(1, loaded.Tracks(1).Enumerates(1).Value)

            Assert.Equal(2, loaded.Frames.Count)
            For t As Integer = 0 To 1
                ' Comparing ticks catches any loss of milliseconds in the saved timestamp.
                Assert.Equal(saved.Frames(t).TimeStamp.Ticks, loaded.Frames(t).TimeStamp.Ticks)
                Assert.Equal(saved.Frames(t).Frames.Count, loaded.Frames(t).Frames.Count)
                For f As Integer = 0 To saved.Frames(t).Frames.Count - 1
                    Dim expected As Frame = saved.Frames(t).Frames(f)
                    Dim actual As Frame = loaded.Frames(t).Frames(f)
                    Assert.Equal(expected.Track, actual.Track)
                    Assert.Equal(expected.SpecialMode, actual.SpecialMode)
                    Assert.Equal(expected.Value, actual.Value)
                    ' Checks that the value's type also survives the round trip, so a Double or
                    ' Integer does not come back as some other type with an equal value.
                    Assert.IsType(expected.Value.GetType(), actual.Value)
                Next
            Next

            ' The loaded session takes further time frames.
            Dim third As New TimeFrame(New Date(2024, 3, 1, 10, 0, 2, 250))
            ' A new item object with an existing key is added to a session that never held the
            ' original items.
            third.Frames.Add(New Watch("AI1"), SpecialMode.Read, 22.75)
            loaded.Frames.Add(third)

            Assert.Equal(3, loaded.Frames.Count)
            Assert.Equal(22.75, loaded.Frames(2).Frames(0).Value)
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub RemovedTrackTakesItsFramesAndLaterTracksMoveDown()
        Dim session As Session = LogSession()

        ' Removing the temperature track drops its frame from every time frame, and the fan's
        ' track index moves down from 1 to 0.
        session.Tracks.RemoveAt(0)

        Assert.Equal(1, session.Tracks.Count)
        Assert.Equal("Fan", session.Tracks(0).Name)
        For Each tf As TimeFrame In session.Frames
            Assert.Equal(1, tf.Frames.Count)
            Assert.Equal(0, tf.Frames(0).Track)
        Next
        ' The fan was written 0 in the second time frame.
        Assert.Equal(0, session.Frames(1).Frames(0).Value)
    End Sub

    <Fact>
    Public Sub LoadingAnUnknownSpecialModeFailsAsAnApplicationException()
        Dim file As String = TempFile()
        Try
            Dim saved As Session = LogSession()
            saved.Serializer = New XmlSerializer(file)
            saved.Save()
            Dim xml As String = IO.File.ReadAllText(file, Text.Encoding.Default)
            ' Swaps the Write mode for a name SpecialMode lacks. The file is read and written with
            ' the same encoding so that nothing else in it changes.
            IO.File.WriteAllText(file, xml.Replace("<SpecialMode>Write</SpecialMode>", "<SpecialMode>Override</SpecialMode>"), Text.Encoding.Default)

            Dim loaded As New Session()
            loaded.Serializer = New XmlSerializer(file)

            Assert.Throws(Of ApplicationException)(Sub() loaded.Load())
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

End Class
