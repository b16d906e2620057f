Option Strict On
''' <summary>
''' Typed list of EventRow. add accepts only EventRow, and the indexer casts back, throwing for an
''' index out of range.
''' </summary>
Public Class EventRows
    Inherits System.Collections.CollectionBase
    Public Sub add(ByVal eventRow As EventRow)
        ' This adds objects to your underlying list. 
        ' You define the actual type you are going to work with and which property 
        ' of this class you can validate.
        Me.InnerList.Add(eventRow)
    End Sub

    Default Public ReadOnly Property item(ByVal index As Integer) As EventRow
        ' This will return a specific spot in your collection.
        ' Cast the specific object.
        Get
            Return CType(Me.InnerList.Item(index), EventRow)
        End Get
    End Property
End Class
