' Collects Frame objects for one logging step. The public Add stores the ILoggedItem in a side
' list and appends a Frame with track -1 to the main list. The internal Add appends a Frame alone,
' so the two lists stay aligned only while the public Add is used.
Namespace TimeFrameLogger
    Public Class Frames
        Inherits CollectionBase
        ''' <summary>
        ''' The item at each index here belongs with the Frame at the same index in List.
        ''' </summary>
        Private mTempLoggedItems As New ArrayList

        Friend Sub New()
            MyBase.New()
        End Sub

        Public Overloads Sub Add(ByVal item As ILoggedItem, ByVal mode As SpecialMode, ByVal value As Object)
            ' The check runs before either list changes, so a rejected call leaves both lists the
            ' same length.
            If value Is Nothing Then
                Throw New NullReferenceException("Cannot add an item with a null value")
            End If
            mTempLoggedItems.Add(item)
            ' A track of -1 marks the frame as not yet assigned to a track.
            List.Add(New Frame(-1, mode, value))
        End Sub

        Friend Overloads Sub Add(ByVal item As Frame)
            List.Add(item)
        End Sub


        Default Public Property Item(ByVal index As Integer) As Frame
            Get
                Return CType(List.Item(index), Frame)
            End Get
            Set(ByVal Value As Frame)
                List.Item(index) = Value
            End Set
        End Property


        Friend Property LoggedItems() As ArrayList
            Get
                Return mTempLoggedItems
            End Get
            Set(ByVal Value As ArrayList)
                mTempLoggedItems = Value
            End Set
        End Property

    End Class
End Namespace
