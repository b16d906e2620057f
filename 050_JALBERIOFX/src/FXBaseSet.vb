' Wraps CollectionBase's inner list as a collection of FXBaseItem objects, with append,
' insert-at-position and indexed reads that cast back to FXBaseItem.
Namespace JALBERIO.FX
Public Class FXBaseSet : Inherits CollectionBase

    Public Overridable Sub Add(ByRef item As FXBaseItem)
        Me.InnerList.Add(item)
    End Sub

    Public Overridable Sub Add(ByRef item As FXBaseItem, ByVal index As Integer)
        ' Insert shifts later entries up by one. The index must lie between 0 and Count.
        Me.InnerList.Insert(index, item)
    End Sub

    Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As FXBaseItem
        Get
            Return CType(Me.InnerList(index), FXBaseItem)
        End Get
    End Property

    Public Overridable Sub Sort()

    End Sub


    Public Overridable Function DBPrevious(ByVal item As FXBaseItem) As FXBaseItem

    End Function

End Class
End Namespace
