''' <summary>
''' Typed list of ApplTemplate objects over CollectionBase, appended in order and cast back when
''' read by index.
''' </summary>
Public Class ApplTemplates
    Inherits CollectionBase

    Public Sub Add(ByVal applTemplate As ApplTemplate)
        Me.InnerList.Add(applTemplate)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ApplTemplate
        Get
            Return CType(Me.InnerList(index), ApplTemplate)
        End Get
    End Property

End Class
