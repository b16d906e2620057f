' Records watch values into a logging session as time frames, leaving Log(eCommand) for derived
' classes. Each tick's UpdateTimeFrame pushes the finished frame into a TimeFrameQueue and opens a
' new one; when the queue raises DequeuedElement, RegisterTimeFrame adds the frame to the session
' and counts its entries against a threshold, raising MaxDataReached or MemoryFull. The session,
' the open frame and the queue are shared by every method. Every constructor calls pInitMembers,
' which creates the queue and wires session and queue events to overridable hooks.
#Region "Imports"

#Region "JALBERIO Imports"
Imports JALBERIO.FX
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Objects
Imports JALBERIO.Loggers
Imports JALBERIO.Serializers
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.UoM
Imports JALBERIO.FX.Devices

#End Region

#End Region

<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class LoggerManager
    Implements IDisposable

    Public Delegate Sub MemoryLowEventHandler()
    Public Delegate Sub FramesLevelEventHandler()

    ''' <summary>
    ''' Raised from RegisterTimeFrame each time the running count of logged entries reaches the
    ''' threshold; the count then restarts at zero.
    ''' </summary>
    Public Event MaxDataReached As FramesLevelEventHandler
    ''' <summary>
    ''' Raised when adding a frame to the session throws the session's LowMemoryException; that
    ''' frame is not added again.
    ''' </summary>
    Public Event MemoryFull As MemoryLowEventHandler

    ''' <summary>
    ''' Created as a raw-data session but cast to the time-frame session type wherever tracks,
    ''' frames or saving are used.
    ''' </summary>
    Protected moLogSession As RawDataLogger.Session
    Protected moCurrTimeFrame As TimeFrameLogger.TimeFrame
    ''' <summary>
    ''' Timestamp of the frame started or flushed last; Update stamps its single-watch frames with
    ''' it.
    ''' </summary>
    Protected moPreviousDt As Date
    Protected moTfQueue As TimeFrameQueue
    ''' <summary>
    ''' Entry threshold; pInitMembers sets -1, and any value of 0 or less turns the counting off.
    ''' </summary>
    Private miMaxFrames As Integer
    Private miFramesLogged As Integer
    Private Const SIMULATION_TICK As Integer = 1
    Private Shared ReadOnly LOG_FILE As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Log.tmp")
    Private disposed As Boolean = False
    Private moUnitSystem As MeasureSystem

#Region "Construction"
    Public Sub New()
        moLogSession = New RawDataLogger.Session()
        pInitMembers()
    End Sub

    ''' <summary>
    ''' maxframes is assigned after pInitMembers, which would otherwise reset it to -1.
    ''' </summary>
    Public Sub New(ByVal maxframes As Integer)
        moLogSession = New RawDataLogger.Session()
        pInitMembers()
        miMaxFrames = maxframes
    End Sub

    Public Sub New(ByVal memoryPercent As Integer, ByVal maxframes As Integer)
        moLogSession = New RawDataLogger.Session(memoryPercent)
        pInitMembers()
        miMaxFrames = maxframes
    End Sub

    Property UnitsSystem() As MeasureSystem
        Get
            Return moUnitSystem
        End Get
        Set(ByVal value As MeasureSystem)
            moUnitSystem = value
        End Set
    End Property

#End Region
    Public ReadOnly Property Session() As RawDataLogger.Session
        Get
            Return moLogSession
        End Get
    End Property
    ''' <summary>
    ''' Removes the first track whose item key equals key and stops; if none matches, nothing
    ''' changes.
    ''' </summary>
    Public Sub Remove(ByVal key As String)
        Dim tt As TimeFrameLogger.Track

        For i As Integer = 0 To CType(moLogSession, TimeFrameLogger.Session).Tracks.Count - 1
            tt = CType(moLogSession, TimeFrameLogger.Session).Tracks.Item(i)
            If tt.Item.Key = key Then
                CType(moLogSession, TimeFrameLogger.Session).Tracks.RemoveAt(i)
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Adds the watch's current value to the open frame under its mode, skipping a watch whose
    ''' Value is Nothing; StartLogging or UpdateTimeFrame must have opened a frame first.
    ''' </summary>
    Public Sub Log(ByVal watch As SimulatorPlugin.Watch)
        Dim value As JALBERIO.Common.Types.Value = watch.Value
        If Not value Is Nothing Then
            moCurrTimeFrame.Frames.Add(watch, watch.Mode, value)
        End If
    End Sub

    Public MustOverride Sub Log(ByVal opType As eCommand)

    ''' <summary>
    ''' Opens the first time frame of a run, logs the current value of each watch in it and returns
    ''' the start time, which the dispatcher's clock starts from.
    ''' </summary>
    Public Overridable Function StartLogging(ByVal watches As Watches) As DateTime
        ' The same instant starts the first frame and becomes moPreviousDt.
        Dim dtStart As DateTime = DateTime.Now

        moCurrTimeFrame = New TimeFrameLogger.TimeFrame(dtStart)
        moPreviousDt = dtStart
        For Each watch As SimulatorPlugin.Watch In watches
            Log(watch)
        Next
        Return dtStart
    End Function

    ''' <summary>
    ''' Flushes the open frame, if any, to the queue and keeps its timestamp, then opens and returns
    ''' a new frame at dt; after Clear() there is no open frame, so the call only opens one.
    ''' </summary>
    Public Overridable Function UpdateTimeFrame(ByVal dt As Date) As JALBERIO.Loggers.TimeFrameLogger.TimeFrame
        ' New data are flushed to the time frame queue
        If moCurrTimeFrame IsNot Nothing Then
            moTfQueue.Enqueue(moCurrTimeFrame)
            moPreviousDt = moCurrTimeFrame.TimeStamp
        End If
        ' Create a new time frame
        moCurrTimeFrame = New TimeFrameLogger.TimeFrame(dt)
        Return moCurrTimeFrame
    End Function

    ''' <summary>
    ''' Serializes the whole session to XML and then detaches the serializer. iname is a Static
    ''' local, kept across calls on this instance: given a file name, the counter is appended and
    ''' then raised, e.g. "run" gives run0, then run1.
    ''' </summary>
    Public Sub SaveSession(ByVal filename As String)
        Static iname As Integer
        Dim moSerial As XmlSerializer

        If filename Is Nothing Then
            filename = LOG_FILE & iname.ToString
            moSerial = New XmlSerializer(LOG_FILE)
        Else
            moSerial = New XmlSerializer(filename & iname.ToString)
            iname += 1
        End If
        CType(moLogSession, TimeFrameLogger.Session).Serializer = moSerial
        CType(moLogSession, TimeFrameLogger.Session).Save()
        CType(moLogSession, TimeFrameLogger.Session).Serializer = Nothing
    End Sub

    ''' <summary>
    ''' Empties every logged frame and the session's frame list, keeping the tracks when NoTrack is
    ''' True; the open frame is kept, so Log(watch) can go on adding to it.
    ''' </summary>
    Public Overridable Sub Clear(ByVal NoTrack As Boolean)
        Dim loFrame As JALBERIO.Loggers.TimeFrameLogger.TimeFrame

        For Each loFrame In CType(moLogSession, TimeFrameLogger.Session).Frames
            loFrame.Frames.Clear()
        Next
        CType(moLogSession, TimeFrameLogger.Session).Frames.Clear()
        If Not NoTrack Then
            CType(moLogSession, TimeFrameLogger.Session).Tracks.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Also drops the open frame and all tracks, so a frame must be opened again before Log(watch)
    ''' is called.
    ''' </summary>
    Public Overridable Sub Clear()
        Dim loFrame As JALBERIO.Loggers.TimeFrameLogger.TimeFrame

        moCurrTimeFrame = Nothing
        For Each loFrame In CType(moLogSession, TimeFrameLogger.Session).Frames
            loFrame.Frames.Clear()
        Next
        CType(moLogSession, TimeFrameLogger.Session).Frames.Clear()
        CType(moLogSession, TimeFrameLogger.Session).Tracks.Clear()
    End Sub

    ''' <summary>
    ''' Queues a one-entry frame holding the watch value as Single, stamped with moPreviousDt;
    ''' unlike Log(watch), it needs the watch to have a value.
    ''' </summary>
    Public Overridable Sub Update(ByVal watch As SimulatorPlugin.Watch)
        Dim tf As New JALBERIO.Loggers.TimeFrameLogger.TimeFrame(moPreviousDt)

        tf.Frames.Add(watch, watch.Mode, watch.Value.ToSingle)
        moTfQueue.Enqueue(tf)

    End Sub
    ''' <summary>
    ''' This hook and the two after it are wired to the session's Tracks.Added, NewData and
    ''' NewTimeFrame events in pInitMembers and do nothing here unless overridden.
    ''' </summary>
    Protected Overridable Sub AddedTrack(ByVal track As JALBERIO.Loggers.TimeFrameLogger.Track)

    End Sub

    Protected Overridable Sub UpdateValueOverTrack(ByVal trackIndex As Integer, ByVal value As Object)

    End Sub

    Protected Overridable Sub NewTimeFrame(ByVal source As JALBERIO.Loggers.TimeFrameLogger.TimeFrame)

    End Sub

    ''' <summary>
    ''' Example: threshold 100 and frames of 40 entries each give counts 40, 80 and 120; at 120
    ''' MaxDataReached fires and the count resets to 0, dropping the 20 over.
    ''' </summary>
    Protected Overridable Sub RegisterTimeFrame(ByVal timeFrame As JALBERIO.Loggers.TimeFrameLogger.TimeFrame)
        Dim du As TimeFrameLogger.Session.LowMemoryException

        Try
            CType(moLogSession, TimeFrameLogger.Session).Frames.Add(timeFrame)
            If miMaxFrames > 0 Then
                miFramesLogged += timeFrame.Frames.Count
                If miFramesLogged >= miMaxFrames Then
                    RaiseEvent MaxDataReached()
                    miFramesLogged = 0
                End If
            End If
        Catch du
            RaiseEvent MemoryFull()
        End Try
    End Sub

    ''' <summary>
    ''' Changes the threshold at any time; the running count keeps its value.
    ''' </summary>
    Public Overridable Sub SavingThreshold(ByVal MaxFrames As Integer)
        miMaxFrames = MaxFrames
    End Sub

    ''' <summary>
    ''' Disposes the queue once; a second call, or a call with disposing False, does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing And Not disposed Then
            disposed = True
            moTfQueue.Dispose()
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Uses moLogSession, so each constructor creates the session before calling this.
    ''' </summary>
    Private Sub pInitMembers()
        moTfQueue = New TimeFrameQueue
        miMaxFrames = -1
        ' ----------------------------------------------------
        ' Add Handlers
        ' ----------------------------------------------------
        AddHandler CType(moLogSession, TimeFrameLogger.Session).Tracks.Added, AddressOf AddedTrack
        AddHandler CType(moLogSession, TimeFrameLogger.Session).NewData, AddressOf UpdateValueOverTrack
        AddHandler moTfQueue.DequeuedElement, AddressOf RegisterTimeFrame
        AddHandler CType(moLogSession, TimeFrameLogger.Session).NewTimeFrame, AddressOf NewTimeFrame
    End Sub
End Class
