''' <summary>
''' Holds a name, a key and one Watches collection that is created in the constructor and exposed
''' read-only, so callers can't replace it. The key is set only at construction. IsDefault is true
''' only when the key equals "K0", and IsEmpty is true when the collection's Count is zero. The name
''' can be renamed only from within the same assembly. ComVisible(False) keeps the class hidden from
''' COM clients.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class Basket

    Private msName As String
    Private moWatches As Watches
    Private msKey As String

    Public Sub New(ByVal name As String, ByVal key As String)
        msName = name
        moWatches = New Watches
        msKey = key
    End Sub

    Public ReadOnly Property Watches() As Watches
        Get
            Return moWatches
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return msKey
        End Get
    End Property

    Public ReadOnly Property IsDefault() As Boolean
        Get
            ' Only the basket keyed "K0" counts as the default one.
            If msKey = "K0" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            If moWatches.Count = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Friend Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

End Class
