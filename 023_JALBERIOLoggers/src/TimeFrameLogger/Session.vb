Imports JALBERIO.Serializers
Imports System.Collections.Specialized

Namespace TimeFrameLogger

#Region "Session"
    ''' <summary>
    ''' Represents a TimeFramelogger session.
    ''' Drives the logging process with timeframes.
    ''' </summary>
    Public Class Session

        ''' <summary>
        ''' -1 turns off the memory check in TimeFrames.Add. Any value from 0 up is the lowest
        ''' percentage of available memory at which a timeframe can still be added.
        ''' </summary>
        Private mMemoryPercent As Integer = -1
        Private mSerializer As ISessionSerializer
        Private mTimeFrames As TimeFrames
        Private mLowMemory As LowMemorySubscriber

        ''' <summary>
        ''' Gets the timeframes collection. 
        ''' If available, this will be reused for load and log.
        ''' </summary>
        Public ReadOnly Property Frames() As TimeFrames
            Get
                ' Created on first use, so after Clear the next access starts an empty collection
                ' that is not marked full.
                If mTimeFrames Is Nothing Then
                    mTimeFrames = New TimeFrames(Me)
                End If
                Return mTimeFrames
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so mTracks_Removed stays attached when Clear or Load assigns a new
        ''' Tracks instance.
        ''' </summary>
        Private WithEvents mTracks As Tracks

        ''' <summary>
        ''' Gets the tracks collection.
        ''' </summary>
        Public ReadOnly Property Tracks() As Tracks
            Get
                Return mTracks
            End Get
        End Property

        Private mApplicationId As Integer

        ''' <summary>
        ''' Gets or sets the application ID associated with this session.
        ''' </summary>
        Public Property ApplicationId() As Integer
            Get
                Return mApplicationId
            End Get
            Set(ByVal value As Integer)
                mApplicationId = value
            End Set
        End Property

        Private mInfos As String

        ''' <summary>
        '''  General infos.
        ''' </summary>
        Public Property Infos() As String
            Get
                Return mInfos
            End Get
            Set(ByVal value As String)
                mInfos = value
            End Set
        End Property


        ''' <summary>
        ''' Represents the method that will handle the TrackFormat event of a Section.
        ''' </summary>
        ''' <param name="item">The current track.</param>
        ''' <remarks>Use this event to perform any formatting of the track before serialization.</remarks>
        Public Delegate Sub TrackFormatEventHandler(ByVal item As Track)

        ''' <summary>
        ''' Raised when a new track need to be formatted before being serialized.
        ''' Use this event if you need to perform any formatting before the serialization.
        ''' </summary>
        Public Event TrackFormat As TrackFormatEventHandler


        ''' <summary>
        ''' Represents the method that will handle the TrackParse event of a Section.
        ''' </summary>
        ''' <param name="key">The identifier key can be used to associated a ILoggedItem component.</param>
        ''' <param name="item">The parsed track.</param>
        Public Delegate Sub TrackParseEventHandler(ByVal key As String, ByVal item As Track)

        ''' <summary>
        ''' Raised when a track is deserialized and needs to be parsed to get back any infos.
        ''' </summary>
        ''' <remarks>You can use this event to associate a track to a loggeditem component.</remarks>
        Public Event TrackParse As TrackParseEventHandler

        ''' <summary>
        '''  Represents the method that will handle the FrameFormat event of a Session.
        ''' </summary>
        ''' <param name="item">The current Frame.</param>
        ''' <param name="rawData">The raw string value of the frame that will be assigned to the Rawdata column of the datatable to be serialized.</param>
        ''' <remarks>The timeframe save operation uses a dataset for each timeframe.
        ''' the rawdata column is of type string, giving the opportunity to the programmer to play updating this string in programmatically. 
        ''' The intended use is to compile a user-friendly real string value for the frame (eg: "32 Amperes"</remarks>
        Public Delegate Sub FrameFormatEventHandler(ByVal item As Frame, ByRef rawData As String)

        ''' <summary>
        ''' Raised when a Timeframe is saved and needs raw data formatting for the Rawdata column.
        ''' </summary>
        ''' <remarks>
        ''' Note that the FrameFormat event is raised BEFORE a new row is serialized.
        ''' </remarks>
        Public Event FrameFormat As FrameFormatEventHandler

        ''' <summary>
        ''' Represents a method that handles a parsed frame.
        ''' </summary>
        ''' <param name="item">The parsed frame.</param>
        ''' <param name="rawData">The raw string value of the frame.</param>
        Public Delegate Sub FrameParseEventHandler(ByVal item As Frame, ByVal rawData As String)

        ''' <summary>
        ''' Raised when a frame is deserialized and needs to be parsed to get back any infos.
        ''' </summary>
        ''' <remarks>
        ''' You can use this event in the loading process to get back the raw data of the frame.
        ''' </remarks>
        Public Event FrameParse As FrameParseEventHandler

        ''' <summary>
        ''' Represents the method that will handle the NewData event of a session.
        ''' </summary>
        ''' <param name="trackIndex">The index of the track.</param>
        ''' <param name="value">The new value.</param>
        ''' <remarks>Use this event to add the given value to the datasource if any.</remarks>
        Public Delegate Sub NewDataEventHanlder(ByVal trackIndex As Integer, ByVal value As Object)
        ''' <summary>
        ''' Raised when new data is available.
        ''' </summary>
        Public Event NewData As NewDataEventHanlder

        ''' <summary>
        ''' Represents the method that will handle the Stopped event of a section.
        ''' </summary>
        Public Delegate Sub StoppedEventHandler()
        ''' <summary>
        ''' Raised when the even logging is stopped, mostly due to error.
        ''' </summary>
        Public Event Stopped As StoppedEventHandler


        ''' <summary>
        ''' Represents the method that will handle the NewTimeframe event of a Session.
        ''' </summary>
        ''' <param name="timFrame">The new timeframe.</param>
        ''' <remarks>This event is raised even when the timeframes are being loaded form a serialization source.
        ''' So, do not assume that this event signify another timeframe recording.
        ''' </remarks>
        Public Delegate Sub NewTimeFrameEventHandler(ByVal timFrame As TimeFrame)
        ''' <summary>
        '''  Raised when a new timeframe is given to the session.
        ''' </summary>
        Public Event NewTimeFrame As NewTimeFrameEventHandler

        ''' <summary>
        ''' Subscribes to the system low-memory notification. When it fires, later timeframes are
        ''' ignored and Stopped is raised.
        ''' </summary>
        Public Sub New()
            mTracks = New Tracks()
            mLowMemory = New LowMemorySubscriber(Me)
        End Sub

        Protected Overrides Sub Finalize()
            If Not mLowMemory Is Nothing Then mLowMemory.Detach()
            MyBase.Finalize()
        End Sub

        ''' <summary>
        ''' Forwards the system low-memory notification to the session without keeping it alive.
        ''' </summary>
        Private NotInheritable Class LowMemorySubscriber
            Private mTarget As WeakReference

            Public Sub New(ByVal target As Session)
                mTarget = New WeakReference(target)
                AddHandler Microsoft.Win32.SystemEvents.LowMemory, AddressOf OnLowMemory
            End Sub

            Public Sub Detach()
                RemoveHandler Microsoft.Win32.SystemEvents.LowMemory, AddressOf OnLowMemory
            End Sub

            Private Sub OnLowMemory(sender As Object, e As EventArgs)
                Dim s As Session = TryCast(mTarget.Target, Session)
                If s Is Nothing Then
                    Detach()
                Else
                    s.LowMemHandler(sender, e)
                End If
            End Sub
        End Class

        ''' <summary>
        ''' With memoryPercent at 10, TimeFrames.Add throws LowMemoryException once available memory
        ''' drops to 9 percent or less. Passing -1 keeps the check off.
        ''' </summary>
        Public Sub New(ByVal memoryPercent As Integer)
            Me.New()
            mMemoryPercent = memoryPercent
        End Sub

        ''' <summary>
        '''  Gets or sets the serializer (and deserializer) to be used for loading and saving.
        ''' </summary>
        Public Property Serializer() As ISessionSerializer
            Get
                Return mSerializer
            End Get
            Set(ByVal value As ISessionSerializer)
                mSerializer = value
            End Set
        End Property

        ''' <summary>
        ''' Saves the session.
        ''' </summary>
        Public Sub Save()
            If mSerializer Is Nothing Then Throw New NullReferenceException("Session has no associated serializer, cannot save.")
            ' Info and ApplicationID are handed over before Begin and Open, so the serializer has
            ' them when writing starts.
            mSerializer.Info = mInfos
            mSerializer.ApplicationID = mApplicationId
            mSerializer.Begin()
            mSerializer.Open(ISessionSerializer.OpenModes.Save)
            Try
                ' Tracks are written before timeframes because each frame row refers to a track by
                ' its index.
                SaveTracks()
                SaveTimeFrames()
                mSerializer.Close()
            Catch ex As Exception
                ' Any failure cancels the write and rethrows the exception, so End is reached only
                ' after a successful Close.
                mSerializer.Cancel()
                Throw
            End Try
            mSerializer.End()
        End Sub

        ''' <summary>
        ''' Loads the session.
        ''' </summary>
        Public Sub Load()
            If mSerializer Is Nothing Then Throw New NullReferenceException("Session has no associated serializer, cannot load.")
            ' Clearing first stops loaded tracks from being appended after existing ones, which
            ' would shift the track indices stored in the frame rows.
            Clear()
            ' A fresh collection is not marked full, so an earlier low-memory stop does not block
            ' loading.
            mTimeFrames = New TimeFrames(Me)
            mSerializer.Open(ISessionSerializer.OpenModes.Load)
            Try
                ' Tracks must be loaded before frames. Adding each loaded timeframe runs Refresh,
                ' which raises NewData and NewTimeFrame just as during live logging.
                LoadTracks()
                LoadFrames()
                mApplicationId = mSerializer.ApplicationID
                mInfos = mSerializer.Info

            Catch ex As Exception
                Throw New ApplicationException("Error loading saved infos.", ex)
            Finally
                ' The serializer is closed whether loading succeeded or not.
                mSerializer.Close()
            End Try
        End Sub


        ''' <summary>
        ''' Clears the current session.
        ''' </summary>
        Public Sub Clear()
            ' Assigning a new Tracks drops every track without raising Removed, so no frame
            ' reindexing runs.
            mTracks = New Tracks()
            mTimeFrames = Nothing
        End Sub

        ''' <summary>
        ''' Represents the memory info.
        ''' </summary>
        Public Structure MemoryInfo
            ''' <summary>
            ''' Porcentage of available memory, from 0 to 100.
            ''' </summary>
            Public PercentAvailable As Integer
            ''' <summary>
            ''' The total amount of physical memory.
            ''' </summary>
            Public Total As Integer
            ''' <summary>
            ''' The amount of available physical memory.
            ''' </summary>
            Public Available As Integer
        End Structure

        ''' <summary>
        ''' Passed ByRef to kernel32, so the field order and sizes must match the Win32 MEMORYSTATUS
        ''' layout.
        ''' </summary>
        Private Structure MEMORYSTATUS
            Public dwLength As Integer
            Public dwMemoryLoad As Integer
            Public dwTotalPhys As UIntPtr
            Public dwAvailPhys As UIntPtr
            Public dwTotalPageFile As UIntPtr
            Public dwAvailPageFile As UIntPtr
            Public dwTotalVirtual As UIntPtr
            Public dwAvailVirtual As UIntPtr
        End Structure

        Private Shared Function ToInt(ByVal value As UIntPtr) As Integer
            Return CInt(Math.Min(value.ToUInt64(), CULng(Integer.MaxValue)))
        End Function

        ''' <summary>
        ''' Gets the current memory info.
        ''' </summary>
        Public Shared ReadOnly Property Memory() As MemoryInfo
            Get
                Dim msg As MEMORYSTATUS
                GlobalMemoryStatus(msg)
                ' dwMemoryLoad is the percentage of memory in use, so a load of 73 gives
                ' PercentAvailable 27. Total and Available are in bytes.
                Return New MemoryInfo With {.PercentAvailable = 100 - msg.dwMemoryLoad, _
                        .Total = ToInt(msg.dwTotalPhys), .Available = ToInt(msg.dwAvailPhys)}
            End Get
        End Property

        Private Declare Sub GlobalMemoryStatus Lib "Kernel32" (ByRef lpBuffer As MEMORYSTATUS)

        ''' <summary>
        ''' Automaticaly transfert data from the input data source to the output data source.
        ''' </summary>
        ''' <param name="source">The source timeframe to be transferred.</param>
        Private Sub Refresh(ByVal source As TimeFrame)
            ' ix walks source.Frames in step with LoggedItems, so both must hold one entry per
            ' item, in the same order.
            Dim ix As Integer
            For Each item As ILoggedItem In source.Frames.LoggedItems
                Dim frmPoint As Frame = source.Frames(ix)
                Dim trackIndex As Integer = mTracks.IndexOf(item)
                If trackIndex = -1 Then
                    ' A new track takes the current count as its index, which is the position it
                    ' gets when it is added just below.
                    trackIndex = mTracks.Count
                    frmPoint.SetTrack(trackIndex)
                    mTracks.Add(New Track(item, frmPoint.SpecialMode))
                Else
                    frmPoint.SetTrack(trackIndex)
                End If
                Try
                    RaiseEvent NewData(trackIndex, frmPoint.Value)
                Finally
                    ix += 1
                End Try
            Next

            Try
                RaiseEvent NewTimeFrame(source)

            Finally
            End Try
            source.Frames.LoggedItems = Nothing
        End Sub

        ''' <summary>
        ''' This method is responsible of looping the collection of tracks and their Enumerates.
        ''' </summary>
        ''' <remarks>
        ''' - every track is serialized (even tracks with no enumration, obviously).
        ''' - track related info: Info, UOF, Name
        ''' - Enumeration related info: Name, Value.
        ''' </remarks>
        Private Sub SaveTracks()
            Dim enumerations As NameValueCollection
            Dim trackData As New NameValueCollection
            Dim currentTrack As Integer
            ' loop tracks.
            For Each trk As Track In Me.Tracks

                ' Counted from 1, so the last-item flag passed to Add is True only for the final
                ' track. With 3 tracks the flags are False, False, True.
                currentTrack += 1
                RaiseEvent TrackFormat(trk)

                With trackData

                    ' common properties
                    If Not trk.Item Is Nothing Then
                        ' Written only when the track has a logged item. Tracks rebuilt by Load
                        ' have none unless a TrackParse handler sets one.
                        .Add("Key", trk.Item.Key)
                    End If

                    .Add("Info", trk.Info)
                    .Add("Name", trk.Name)
                    .Add("UnitOfMeasure", trk.UnitOfMeasure)
                    .Add("SpecialMode", trk.SpecialMode.ToString)


                    ' HasEnums turns True as soon as Enumerates has been read, so a track whose
                    ' collection exists but is empty still takes this branch with an empty
                    ' collection.
                    If trk.HasEnums Then
                        ' special treatment of enums values (if assigned).
                        enumerations = New NameValueCollection
                        For Each ev As Track.EnumValue In trk.Enumerates
                            enumerations.Add(ev.Name, ev.Value.ToString)
                        Next

                        ' final save statement for an enum-based track.
                        mSerializer.Add(trackData, enumerations, currentTrack = Me.Tracks.Count)
                        ' trackData is reused for every track and emptied after each Add call.
                        trackData.Clear()
                        enumerations = Nothing
                        Continue For
                    End If

                    ' final save statement for a value-based track.
                    mSerializer.Add(trackData, Nothing, currentTrack = Me.Tracks.Count)
                    trackData.Clear()

                End With
            Next
        End Sub

        ''' <summary>
        ''' This method is responsible of looping the timeframes and corresponding frames.
        ''' </summary>
        ''' <remarks>
        ''' It prepare the databale to be filled with the base values of a frame (track, SM, Value, RawData (string) and type).
        ''' It refresh the rawData for the frame.
        ''' </remarks>
        Private Sub SaveTimeFrames()
            Dim current As Integer
            For Each tf As TimeFrame In Me.Frames
                current += 1
                ' table creation and populating
                Dim table As DataTable = CreateFrameTable()
                For Each itm As Frame In tf.Frames
                    table.Rows.Add(CreateTableRow(table, itm))
                Next
                ' One table per timeframe, keyed by its timestamp. The last-item flag works as in
                ' SaveTracks.
                mSerializer.Add(tf.TimeStamp, table, current = Me.Frames.Count)
            Next
        End Sub

        ''' <summary>
        ''' Creates the table to be serialized.
        ''' </summary>
        Private Function CreateFrameTable() As DataTable
            ' Column order must match the indices 0 to 4 used by CreateTableRow and LoadFrames.
            Dim table As New DataTable("Frames")
            With table.Columns
                .Add("Track", GetType(Int32))
                .Add("SpecialMode", GetType(Int32))
                .Add("Value", GetType(Object))
                .Add("RawData", GetType(String))
                .Add("ValueType", GetType(String))
            End With
            Return table
        End Function

        ''' <summary>
        ''' Assign the current values of the timeframe to the given table row.
        ''' </summary>
        ''' <param name="table">The table for which a row will be created.</param>
        Private Function CreateTableRow(ByVal table As DataTable, ByVal framePoint As Frame) As DataRow
            ' Stays Nothing unless a FrameFormat handler assigns it, since the handler receives it
            ' ByRef.
            Dim rawData As String = Nothing

            ' format the rawdata column of the current row.
            RaiseEvent FrameFormat(framePoint, rawData)

            ' assign values to columns.
            Dim row As DataRow = table.NewRow
            row(0) = framePoint.Track
            row(1) = framePoint.SpecialMode
            row(2) = framePoint.Value
            row(3) = rawData
            ' Value must not be Nothing, because its type name is stored. The name is written
            ' without an assembly, so on load Type.GetType resolves it only for types in mscorlib
            ' or the calling assembly.
            row(4) = framePoint.Value.GetType().ToString()
            Return row
        End Function

        ''' <summary>
        ''' Tracks are added in stored order, so each track gets back the index that the frame rows
        ''' refer to.
        ''' </summary>
        Private Sub LoadTracks()
            ' loop for all available tracks.
            For Each sessionTrack As ISessionTrack In Me.mSerializer.Tracks
                ' SpecialMode was saved by name with ToString, so it is parsed back by name. An
                ' unknown name makes Enum.Parse throw.
                Dim spMode As SpecialMode = DirectCast([Enum].Parse(GetType(SpecialMode), sessionTrack.TrackData("SpecialMode")), SpecialMode)
                ' Loaded tracks have no logged item. A TrackParse handler can attach one using the
                ' key.
                Dim t As Track = New Track(Nothing, spMode)
                With t
                    .Name = sessionTrack.TrackData("Name")
                    .Info = sessionTrack.TrackData("Info")
                    .UnitOfMeasure = sessionTrack.TrackData("UnitOfMeasure")
                End With

                ' ennumerations, if any.
                If Not sessionTrack.TrackEnums Is Nothing Then
                    For Each enumKey As String In sessionTrack.TrackEnums.Keys
                        ' Enum values were saved as strings and must parse as Integer.
                        t.Enumerates.Add(enumKey, Integer.Parse(sessionTrack.TrackEnums.Item(enumKey)))
                    Next
                End If

                ' raises the parse event.
                RaiseEvent TrackParse(sessionTrack.TrackData("key"), t)

                ' finally, add the track to the collection.
                Me.Tracks.Add(t)
            Next
        End Sub

        Private Sub LoadFrames()
            For Each sessionFrame As ISessionTimeFrame In Me.mSerializer.TimeFrames
                Dim tf As New TimeFrame(sessionFrame.TimeStamp)
                For Each row As DataRow In sessionFrame.Frames.Rows
                    Dim trackIndex As Integer = Convert.ToInt32(row.Item(0))
                    Dim spMode As SpecialMode = CType(row.Item(1), SpecialMode)
                    Dim valueType As System.Type = System.Type.GetType(row.Item(4).ToString)
                    ' Converts the stored value back to the type recorded in column 4.
                    Dim value As Object = Convert.ChangeType(row.Item(2), valueType)
                    Dim frm As New Frame(trackIndex, spMode, value)
                    ' Column 3 may hold DBNull, which Convert.ToString turns into an empty string.
                    RaiseEvent FrameParse(frm, Convert.ToString(row.Item(3)))
                    tf.Frames.Add(frm)
                    '   End of the row reading loop.
                Next
                ' Goes through TimeFrames.Add, so the memory threshold applies while loading and a
                ' full collection ignores the timeframe.
                Me.Frames.Add(tf)
            Next
        End Sub

        ''' <summary>
        '''  Handles the low memory.
        ''' </summary>
        Private Sub LowMemHandler(sender As Object, e As EventArgs)
            ' Marks the collection full so later Add calls are ignored without error. Only the new
            ' collection created by Load or Clear resets this.
            If Not mTimeFrames Is Nothing Then
                mTimeFrames.IsFull = True
            End If
            RaiseEvent Stopped()
        End Sub

#Region "Tracks Events Handler"
        ''' <summary>
        ''' This event is raised when a track is removed.
        ''' </summary>
        ''' <param name="trackIndex">The index of the removed track.</param>
        ''' <remarks>track removal has a side effect on the session, its frames needs to be updated.</remarks>
        Private Sub mTracks_Removed(trackIndex As Integer) Handles mTracks.Removed
            ' loop on frames.
            For Each tf As TimeFrame In Me.Frames
                ' ix advances only when the frame is kept, because RemoveAt shifts the next frame
                ' into the current position.
                Dim ix = 0
                'frame iteration.
                While ix < tf.Frames.Count
                    ' Frames of the removed track are deleted and later tracks shift down by one.
                    ' Removing track 2 turns track 5 into 4.
                    Dim frm As Frame = tf.Frames(ix)

                    ' is the current frame related to removed track?
                    If frm.Track = trackIndex Then
                        ' yes -> remove it from the collection.
                        tf.Frames.RemoveAt(ix)
                    Else
                        ' does the current frame track follow the removed one?
                        If frm.Track > trackIndex Then
                            ' yes -> reindex.
                            frm.SetTrack(frm.Track - 1)
                        End If
                        ix += 1
                    End If
                End While
            Next
        End Sub

#End Region

#Region "class TimeFrames"
        ''' <summary>
        ''' timeframes.
        ''' </summary>
        Public Class TimeFrames
            Inherits CollectionBase

            Private mSession As Session
            Private mFull As Boolean

            ''' <summary>
            ''' Friend, so only Session creates the collection and ties it to its owner.
            ''' </summary>
            Friend Sub New(ByVal owner As Session)
                mSession = owner
            End Sub

            Default Public ReadOnly Property item(ByVal index As Integer) As TimeFrame
                Get
                    Return DirectCast(List(index), TimeFrame)
                End Get
            End Property

            ''' <summary>
            ''' Three outcomes: ignored when full, LowMemoryException when memory is below the
            ''' threshold, otherwise added once.
            ''' </summary>
            Public Sub Add(ByVal item As TimeFrame)
                ' checks for less memory.
                If Not mFull Then
                    If mSession.mMemoryPercent > -1 AndAlso Session.Memory.PercentAvailable < mSession.mMemoryPercent Then
                        Throw New LowMemoryException(String.Format("Available memory is below {0}%", mSession.mMemoryPercent))
                    End If
                    ' in case of reload, dont add twice.            
                    If List.IndexOf(item) = -1 Then
                        ' TimeFrame does not override Equals, so IndexOf compares references. The
                        ' same instance added again is ignored and Refresh runs only once for it.
                        List.Add(item)
                        mSession.Refresh(item)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Set only by the low-memory handler and never reset on the same instance.
            ''' </summary>
            Public ReadOnly Property Full() As Boolean
                Get
                    Return mFull
                End Get
            End Property

            ''' <summary>
            ''' Friend and write-only, so only the session can stop further adds.
            ''' </summary>
            Friend WriteOnly Property IsFull() As Boolean
                Set(ByVal value As Boolean)
                    mFull = value
                End Set
            End Property
        End Class

#End Region

#Region "Low Memory Exception"
        ''' <summary>
        ''' Low memory exeception informations.
        ''' </summary>
        ''' <remarks>
        ''' Through this exception application is able to detect that the session logging needs to be shutdown.
        ''' </remarks>
        Public Class LowMemoryException
            Inherits Exception
            ''' <summary>
            ''' Thrown by TimeFrames.Add when the memory threshold is crossed, so the caller can
            ''' stop logging.
            ''' </summary>
            Public Sub New(ByVal message As String)
                MyBase.New(message)
            End Sub
        End Class
#End Region
    End Class

#End Region

End Namespace
