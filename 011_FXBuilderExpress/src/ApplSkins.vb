''' <summary>
''' Typed list of ApplSkin objects over CollectionBase; Add appends, and the indexer casts entries
''' back by position.
''' </summary>
Public Class ApplSkins
    Inherits CollectionBase

    Public Sub Add(ByVal applSkin As ApplSkin)
        Me.InnerList.Add(applSkin)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ApplSkin
        Get
            Return CType(Me.InnerList(index), ApplSkin)
        End Get
    End Property

End Class
