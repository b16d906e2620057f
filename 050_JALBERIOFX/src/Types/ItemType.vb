' Abstract base for item types that holds a name and an optional ID, both fixed at construction.
' The one-argument constructor leaves ID as Nothing.
Namespace JALBERIO.FX.Types
Public MustInherit Class ItemType
    Private msName As String
    Private msID As String

    Public Sub New(ByVal name As String)
        MyBase.New()
        msName = name
    End Sub

    Public Sub New(ByVal name As String, ByVal ID As String)
        MyBase.New()
        msName = name
        msID = ID
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property
    Public ReadOnly Property ID() As String
        Get
            Return msID
        End Get
    End Property

End Class
End Namespace
