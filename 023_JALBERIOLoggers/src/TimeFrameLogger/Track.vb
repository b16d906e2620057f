' Track describes one logged channel: its display name, info text, unit of measure, special mode,
' the ILoggedItem it came from, and an optional list of named integer values. Session creates
' tracks when a new logged item first appears and when loading, and it saves the enumeration list
' only when HasEnums is true.
Namespace TimeFrameLogger

    Public Class Track

        Private mName As String
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        Private mInfo As String
        Public Property Info() As String
            Get
                Return mInfo
            End Get
            Set(ByVal value As String)
                mInfo = value
            End Set
        End Property

        Private mSpecialMode As SpecialMode
        Public Property SpecialMode() As SpecialMode
            Get
                Return mSpecialMode
            End Get
            Set(ByVal value As SpecialMode)
                mSpecialMode = value
            End Set
        End Property

        Private mUnits As String
        Public Property UnitOfMeasure() As String
            Get
                Return mUnits
            End Get
            Set(ByVal value As String)
                mUnits = value
            End Set
        End Property

        ''' <summary>
        ''' Item is Nothing for tracks rebuilt by Session.Load. Tracks.IndexOf skips such tracks, so
        ''' a loaded track is not matched to a live item by key unless a TrackParse handler sets
        ''' Item.
        ''' </summary>
        Private mItem As ILoggedItem
        Public Property Item() As ILoggedItem
            Get
                Return mItem
            End Get
            Set(ByVal value As ILoggedItem)
                mItem = value
            End Set
        End Property

        Private mEnumValues As EnumValues
        Public ReadOnly Property Enumerates() As EnumValues
            Get
                ' The collection is created on first read, so merely reading Enumerates makes
                ' HasEnums true, and an empty list is then saved as an enum-based track.
                If mEnumValues Is Nothing Then
                    mEnumValues = New EnumValues
                End If
                Return mEnumValues
            End Get
        End Property

        Public Class EnumValues
            Inherits CollectionBase

            Friend Sub New()
            End Sub

            ''' <summary>
            ''' Entries keep their insertion order, and names are not checked for duplicates.
            ''' </summary>
            Public Sub Add(ByVal name As String, ByVal value As Integer)
                List.Add(New EnumValue(name, value))
            End Sub
            Default Public ReadOnly Property item(index As Integer) As EnumValue
                Get
                    Return CType(List.Item(index), EnumValue)
                End Get
            End Property
        End Class

        Public Class EnumValue
            Private mName As String
            Private mValue As Integer

            Public ReadOnly Property Name() As String
                Get
                    Return mName
                End Get
            End Property

            Public ReadOnly Property Value() As Integer
                Get
                    Return mValue
                End Get
            End Property

            Friend Sub New(ByVal enumName As String, ByVal number As Integer)
                mName = enumName
                mValue = number
            End Sub
        End Class


        ''' <summary>
        ''' The constructor is Friend so that tracks come from Session: Refresh passes the live item
        ''' and its frame's special mode, while LoadTracks passes Nothing and the parsed mode.
        ''' </summary>
        Friend Sub New(ByVal loggedItem As ILoggedItem, ByVal mode As SpecialMode)
            mItem = loggedItem
            mSpecialMode = mode
        End Sub

        Public ReadOnly Property HasEnums() As Boolean
            Get
                ' Tests only whether the lazily created collection exists, not whether it holds
                ' any entries.
                Return Not mEnumValues Is Nothing
            End Get
        End Property
    End Class

End Namespace
