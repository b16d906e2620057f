' Keeps Parameter objects in insertion order and looks them up by position or by key.
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Items.ItemCollections


Namespace JALBERIO.FX
<Serializable()> _
Public Class Parameters
    Inherits CollectionBase

    Public Sub Add(ByVal parameter As Parameter)
        Me.InnerList.Add(parameter)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Parameter
        Get
            Return CType(Me.InnerList(index), Parameter)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As Parameter
        Get
            ' Linear scan comparing Key with =; it returns the first match, or Nothing when no
            ' parameter has that key.
            For index As Integer = 0 To Me.InnerList.Count - 1
                Dim parameter As Parameter = CType(Me.InnerList(index), Parameter)
                If (parameter.Key = key) Then
                    Return parameter
                End If
            Next
            Return Nothing
        End Get
    End Property


End Class
End Namespace
