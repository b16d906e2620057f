#Region " Namespace Documentation "

Friend Class NamespaceDoc
End Class

#End Region

''' <summary>
''' Serialize sessions in xml files.
''' </summary>
''' <remarks>
''' The xml serializer should be used in a progressive way to be able to write realtime datas in the file
''' as soon as they arrives so does not consume too much memory.
''' Open the serializer in Save mode, add the tracks, then the time frames, and close it so the file is flushed.
''' </remarks>
Partial Public Class XmlSerializer
    Implements JALBERIO.Serializers.ISessionSerializer

#Region " Private members "

    ''' <summary>The file managed by the xml writer</summary>
    Private mFile As String = Nothing

    ''' <summary>The xml writer</summary>
    Private mWriter As Xml.XmlTextWriter = Nothing

    ''' <summary>Indicates if the tracks section has been initialized</summary>
    Private mTracksInit As Boolean = Nothing
    ''' <summary>Indicates if the time frames section has been initialized</summary>
    Private mFramesInit As Boolean = Nothing

    ''' <summary>All the tracks nodes</summary>
    Private mTracksNodes As Xml.XmlNodeList = Nothing
    ''' <summary>All the timeframes nodes</summary>
    Private mTimeFramesNodes As Xml.XmlNodeList = Nothing

    ''' <summary>The mode open for the serializer (Save/Load)</summary>
    Private mMode As JALBERIO.Serializers.ISessionSerializer.OpenModes

    ''' <summary>The index of the current track/timeframe. Use in an iteration process.</summary>
    Private mIndex As Integer = -1

    ''' <summary>Contains the description of the table containing the timeframes data</summary>
    Private mTFTable As DataTable

    ''' <summary>Used to store the current ApplicationID of the serializer</summary>
    Private mAppId As Integer

    ''' <summary>Used to store informations about the session in the root node</summary>
    Private mInfos As String

#End Region

#Region " TracksEnumerator class "

    ''' <summary>
    ''' The TrackEnumerator class.
    ''' </summary>
    Private Class TrackEnumerator
        Implements ISessionTrack

#Region " Private members "

        Private mSerializer As XmlSerializer
        Private mIndex As Integer = -1

        ''' <summary>
        ''' Reused for every track. Current clears and refills it, so a caller that keeps this
        ''' collection after the next Current sees the later track's data.
        ''' </summary>
        Private mTrackData As New Collections.Specialized.NameValueCollection
        Private mTrackEnums As Collections.Specialized.NameValueCollection
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Builds a new TrackEnumerator instance.
        ''' </summary>
        ''' <param name="parent">The parent XmlSerializer instance.</param>
        Public Sub New(ByVal parent As XmlSerializer)
            mSerializer = parent
        End Sub
#End Region

#Region " IEnumerable Members "

        ''' <summary>
        ''' Returns itself, so a For Each walks this one position. Tracks builds a new
        ''' enumerator on each read, which is how a second pass starts fresh.
        ''' </summary>
        Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me
        End Function

#End Region

#Region " IEnumerator Members "

        ''' <summary>
        '''  Gets the current track as a NameValueCollection
        ''' </summary>
        ''' <returns>
        '''  The current element in the collection
        ''' </returns>
        Private ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Valid only after MoveNext returned True and before Close, which sets
                ' mTracksNodes to Nothing. Returns Me, so every element is this same object.
                Dim trackNode As Xml.XmlNode

                trackNode = mSerializer.mTracksNodes.Item(mIndex)

                mTrackData.Clear()
                ' Reset to Nothing so that a track without an Enums node does not keep the
                ' previous track's enums.
                mTrackEnums = Nothing

                Dim att As Xml.XmlAttribute
                ' The Key attribute lands here under "Key", so TrackData holds the same names
                ' that were passed to Add.
                For Each att In trackNode.Attributes
                    mTrackData.Add(att.Name, att.Value)
                Next

                Dim node As Xml.XmlNode
                For Each node In trackNode.ChildNodes
                    If node.Name = "Enums" Then
                        mTrackEnums = New Collections.Specialized.NameValueCollection
                        Dim enumNode As Xml.XmlNode
                        For Each enumNode In node.ChildNodes
                            mTrackEnums.Add(enumNode.Name, enumNode.InnerText)
                        Next
                    Else
                        ' A repeated element name is not overwritten: NameValueCollection
                        ' joins the values, e.g. "a,b".
                        mTrackData.Add(node.Name, node.InnerText)
                    End If
                Next

                Return Me
            End Get
        End Property

        ''' <summary>
        '''  Moves to the next element in the collection.
        ''' </summary>
        ''' <returns>
        '''  True if the enumerator was successfully advanced to the next element;
        ''' False if the enumerator has passed the end of the collection.
        ''' </returns>
        Private Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            mIndex += 1
            ' Returns False at once when the session has no tracks.
            Return mIndex < mSerializer.mTracksNodes.Count
        End Function

        ''' <summary>
        '''  Sets the enumerator to its initial position, which is before the first 
        '''  element in the collection.  
        ''' </summary>
        Private Sub Reset() Implements System.Collections.IEnumerator.Reset
            mTrackData.Clear()
            mIndex = -1
        End Sub

#End Region

#Region " ISessionTrack Members "

        Public ReadOnly Property TrackData() As System.Collections.Specialized.NameValueCollection Implements ISessionTrack.TrackData
            Get
                Return mTrackData
            End Get
        End Property

        Public ReadOnly Property TrackEnums() As System.Collections.Specialized.NameValueCollection Implements ISessionTrack.TrackEnums
            Get
                Return mTrackEnums
            End Get
        End Property

#End Region

    End Class

#End Region

#Region " TimeFramesEnumerator class "

    ''' <summary>
    ''' The timeframes enumerator class
    ''' </summary>
    Partial Private Class TimeFramesEnumerator
        Implements JALBERIO.Serializers.ISessionTimeFrame

#Region " Private members "
        Private mSerializer As XmlSerializer
        Private mIndex As Integer = -1
        Private mTimeStamp As Date
#End Region

#Region " Constructor "

        ''' <summary>
        ''' Builds a new TimeFramesEnumerator instance.
        ''' </summary>
        ''' <param name="parent">The parent XmlSerializer instance.</param>
        Public Sub New(ByVal parent As XmlSerializer)
            mSerializer = parent
        End Sub

#End Region

#Region " ISessionTimeFrame "
        ''' <summary>
        ''' Gets the content of the time frame
        ''' </summary>
        ''' <seealso cref="ISessionTimeFrame.Frames">Contains the required frames data</seealso>
        Public ReadOnly Property Frames() As System.Data.DataTable Implements JALBERIO.Serializers.ISessionTimeFrame.Frames
            Get
                ' Every enumerator returns the serializer's single table, so Reset on any of
                ' them clears it for all of them.
                Return mSerializer.mTFTable
            End Get

        End Property

        ''' <summary>
        ''' Get the Time frame TimeStamp.
        ''' </summary>
        Public ReadOnly Property TimeStamp() As System.DateTime Implements ISessionTimeFrame.TimeStamp
            Get
                Return mTimeStamp
            End Get
        End Property
#End Region

#Region " IEnumerable Members "
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me
        End Function

#End Region

#Region " IEnumerator Members "

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            mIndex += 1
            Return mIndex < mSerializer.mTimeFramesNodes.Count
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            mIndex = -1
            mSerializer.mTFTable.Clear()
        End Sub

#End Region

#Region " Private members "

        ''' <summary>
        ''' Gets a row of a time frame
        ''' </summary>
        ''' <param name="frameNode">The xml frame node</param>
        ''' <returns>A new row of the timeframe table definition to be filled by the 
        ''' deserialization process</returns>
        Private Function GetFrameData(ByVal frameNode As Xml.XmlNode) As DataRow
            Dim c As Integer
            Dim dr As DataRow

            ' Cells are matched by position, not by element name. Add writes them in column
            ' order, the same order as FramesStruct. Each InnerText string is converted to the
            ' column type when assigned, an empty one in a column typed other than String or
            ' Object becomes DBNull, and the row is not added to mTFTable.
            dr = mSerializer.mTFTable.NewRow

            Dim node As Xml.XmlNode
            For Each node In frameNode.ChildNodes
                If node.InnerText.Length = 0 AndAlso mSerializer.mTFTable.Columns(c).DataType IsNot GetType(String) AndAlso mSerializer.mTFTable.Columns(c).DataType IsNot GetType(Object) Then
                    dr(c) = DBNull.Value
                Else
                    dr(c) = node.InnerText
                End If
                c += 1
            Next

            Return dr
        End Function

#End Region

    End Class

#End Region

#Region " Constructors and Deconstructors "

    Public Sub New(ByVal [file] As String)

        MyBase.New()

        mFile = [file]

    End Sub

#End Region

#Region " Public Properties "

    Public Property File() As String
        Get
            Return mFile
        End Get
        Set(ByVal Value As String)
            mFile = Value
        End Set
    End Property

#End Region

#Region " ISessionSerializer Method Implementations "

    Private Sub Add(ByVal timeStamp As Date, ByVal frames As DataTable, ByVal isLast As Boolean) Implements JALBERIO.Serializers.ISessionSerializer.Add
        If mWriter Is Nothing Then
            Throw New NullReferenceException("Xml Writer not set, please use Open method before using this method")
        End If
        If Not mFramesInit Then
            ' FramesStruct is built from the first table only, so every later table must have
            ' the same columns in the same order. Tracks must be closed with isLast before
            ' this point, or FramesStruct ends up inside Tracks and Load cannot find it at
            ' //Session/FramesStruct.
            WriteTableStruct(frames)
            mWriter.WriteComment("TimeFrames")
            mWriter.WriteStartElement("TimeFrames")
            mFramesInit = True
        End If

        mWriter.WriteStartElement("TimeFrame")
        ' Ticks keep full precision but not DateTime.Kind; one second is 10,000,000 ticks.
        mWriter.WriteAttributeString("TimeStamp", timeStamp.Ticks.ToString)
        mWriter.WriteStartElement("Frames")
        Dim row As DataRow
        For Each row In frames.Rows
            mWriter.WriteStartElement("Frame")
            Dim col As DataColumn
            For Each col In frames.Columns
                ' Column names become element names, so they must be valid XML names. A DBNull
                ' cell is written as an empty element.
                mWriter.WriteElementString(col.ColumnName, row(col.ColumnName).ToString())
            Next
            mWriter.WriteEndElement()
        Next
        ' These close Frames and then TimeFrame; isLast also closes TimeFrames.
        mWriter.WriteEndElement()
        mWriter.WriteEndElement()
        If isLast Then
            mWriter.WriteEndElement()
        End If
    End Sub

    Private Sub Add(ByVal trackInfos As Collections.Specialized.NameValueCollection, ByVal trackEnums As Collections.Specialized.NameValueCollection, ByVal isLast As Boolean) Implements JALBERIO.Serializers.ISessionSerializer.Add
        If mWriter Is Nothing Then
            Throw New NullReferenceException("Xml Writer not set, please use Open method before using this method")
        End If

        If Not mTracksInit Then
            mWriter.WriteComment("Tracks list")
            mWriter.WriteStartElement("Tracks")
            mTracksInit = True
        End If

        mWriter.WriteStartElement("Track")
        ' Key goes into an attribute and is skipped among the elements, so it is written only
        ' once.
        mWriter.WriteAttributeString("Key", trackInfos("Key"))
        Dim s As String
        For Each s In trackInfos.Keys
            If s <> "Key" Then
                ' A key with several values is written as one comma-joined element and comes
                ' back as a single value.
                mWriter.WriteElementString(s, trackInfos(s))
            End If
        Next
        If Not trackEnums Is Nothing Then
            mWriter.WriteStartElement("Enums")
            For Each s In trackEnums.Keys
                mWriter.WriteElementString(s, trackEnums(s))
            Next
            mWriter.WriteEndElement()
        End If
        mWriter.WriteEndElement()
        If isLast Then
            mWriter.WriteEndElement()
        End If
    End Sub

#Region " Properties "

    Private Property ApplicationID() As Integer Implements ISessionSerializer.ApplicationID
        Get
            Return mAppId
        End Get
        Set(ByVal Value As Integer)
            mAppId = Value
        End Set
    End Property

#End Region

#Region " Methods "
    Private Sub Begin() Implements ISessionSerializer.Begin
        ' No batch mode
    End Sub

    Private Sub Cancel() Implements ISessionSerializer.Cancel
    End Sub

    Private Sub Close() Implements JALBERIO.Serializers.ISessionSerializer.Close
        ' Calling Close in Save mode without Open, or calling it twice, throws because mWriter
        ' is then Nothing.
        If mMode = ISessionSerializer.OpenModes.Save Then
            If mWriter Is Nothing Then
                Throw New NullReferenceException("Xml Writer not set, please use Open method before using this method")
            End If

            ' Closes Session when both sections were ended through isLast; WriteEndDocument
            ' closes anything still open.
            mWriter.WriteEndElement()
            mWriter.WriteEndDocument()
            mWriter.Flush()
            mWriter.Close()
            mWriter = Nothing
        End If
        If mMode = ISessionSerializer.OpenModes.Load Then
            ' Enumerators created earlier read these fields, so they cannot be used after
            ' Close.
            mTFTable = Nothing
            mTimeFramesNodes = Nothing
            mTracksNodes = Nothing
        End If
    End Sub

    Private Sub [End]() Implements ISessionSerializer.End

    End Sub

#End Region

#Region " Properties "

    Private Property Info() As String Implements ISessionSerializer.Info
        Get
            Return mInfos
        End Get
        Set(ByVal Value As String)
            mInfos = Value
        End Set
    End Property

    Private ReadOnly Property Tracks() As ISessionTrack Implements ISessionSerializer.Tracks
        Get
            Return New TrackEnumerator(Me)
        End Get

    End Property

    Private ReadOnly Property TimeFrames() As ISessionTimeFrame Implements ISessionSerializer.TimeFrames
        Get
            Return New TimeFramesEnumerator(Me)
        End Get
    End Property

    Private Sub Open(ByVal mode As JALBERIO.Serializers.ISessionSerializer.OpenModes) Implements JALBERIO.Serializers.ISessionSerializer.Open
        mMode = mode
        If mode = JALBERIO.Serializers.ISessionSerializer.OpenModes.Save Then
            Save()
        Else
            Load()
        End If
    End Sub

#End Region

#Region " Notification "

    ''' <summary>
    ''' Deletes the existing file first, so an earlier session at this path is lost even if
    ''' writing fails later. ApplicationID and Info must be set before Open, because WriteInfos
    ''' writes them here.
    ''' </summary>
    Private Sub Save()
        ' Delete file if any
        If System.IO.File.Exists(mFile) Then
            System.IO.File.Delete(mFile)
        End If

        ' Reset so that reopening in Save mode starts new Tracks and TimeFrames sections.
        ' Encoding.Default is the system ANSI code page, and the declaration names it so the
        ' file is read back with it.
        mTracksInit = False
        mFramesInit = False
        ' Create a new Xml Writer instance
        mWriter = New Xml.XmlTextWriter(mFile, System.Text.Encoding.Default)

        ' Opens the XmlTextWriter
        With mWriter
            ' Indents the xml document so its easier to read
            .IndentChar = CChar(" ")
            .Indentation = 2
            .Formatting = Xml.Formatting.Indented

            ' writes the xml declatation
            .WriteStartDocument(True)

            ' you can add a user comment here
            .WriteComment(String.Format("Saved by {0} at {1}-{2}", _
                Environment.UserName, DateTime.Now.ToLongDateString, DateTime.Now.ToLongTimeString))

            ' this would be your root element in the xml file
            .WriteStartElement("Session")

            ' Now we have to add the information that is required to load the file
            WriteInfos()
        End With
    End Sub
    Private Sub Load()
        If Not System.IO.File.Exists(mFile) Then
            Throw New IO.FileNotFoundException(String.Format("{0} not found.", mFile))
        End If

        Dim doc As Xml.XmlDocument
        doc = New Xml.XmlDocument()
        ' With no resolver, DTDs or external entities referenced by the file are not fetched.
        doc.XmlResolver = Nothing
        Try
            ' Load the specified XmlDocument
            doc.Load(mFile)

            ' Load the information we need to know if this is an ARAMIS file
            ' and to what application it belongs to
            ReadInfos(doc.SelectSingleNode("//Session"))

            ' Get the nodes
            mTracksNodes = doc.SelectNodes("//Session/Tracks/Track")
            ' These lists are empty, not Nothing, when a section is absent.
            mTimeFramesNodes = doc.SelectNodes("//Session/TimeFrames/TimeFrame")

            ' A session saved without any time frame has no FramesStruct, so Load throws here
            ' even when it has tracks.
            ReadTableStruct(doc.SelectSingleNode("//Session/FramesStruct"))

        Catch ex As Exception
            Throw

        Finally
            doc = Nothing
        End Try
    End Sub
    Private Sub WriteTableStruct(ByVal table As DataTable)
        mWriter.WriteComment("Frames Structure")
        mWriter.WriteStartElement("FramesStruct")

        Dim col As DataColumn
        For Each col In table.Columns
            ' Stores the full type name without its assembly, e.g. System.Int32.
            mWriter.WriteElementString(col.ColumnName, col.DataType.ToString)
        Next

        mWriter.WriteEndElement()
    End Sub
    Private Sub ReadTableStruct(ByVal tableNode As Xml.XmlNode)

        If tableNode Is Nothing Then
            Throw New ArgumentNullException("Node with timeframe structure infos cannot be null.")
        End If

        mTFTable = New DataTable

        Dim child As Xml.XmlNode
        For Each child In tableNode.ChildNodes
            ' Type.GetType resolves such a name only for types in mscorlib or in this
            ' assembly.
            mTFTable.Columns.Add(New DataColumn(child.Name, Type.GetType(child.InnerText)))
        Next
    End Sub
    Private Sub WriteInfos()
        With mWriter
            ' Attributes must come before any child of Session, so this runs right after the
            ' root element opens.
            .WriteAttributeString("ApplicationID", mAppId.ToString)
            If mInfos IsNot Nothing Then
                .WriteAttributeString("Infos", mInfos)
            End If
        End With
    End Sub

    Private Sub ReadInfos(ByVal root As System.Xml.XmlNode)
        ' The root must carry ApplicationID as an integer, or Load throws.
        mAppId = Integer.Parse(root.Attributes("ApplicationID").Value)
        If root.Attributes("Infos") IsNot Nothing Then
            mInfos = root.Attributes("Infos").Value
        End If
    End Sub

#End Region

#End Region

End Class
