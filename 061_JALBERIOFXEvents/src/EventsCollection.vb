' Typed collection of BaseEvent items filled by the event managers; Add and Remove go straight to
' InnerList, so CollectionBase's OnInsert and OnRemove hooks are not invoked.
Namespace JALBERIO.FX.Events
<Serializable()> _
Public Class EventsCollection
    Inherits System.Collections.CollectionBase

#Region " Methods "

    Public Sub Add(ByVal baseEvent As BaseEvent)
        MyBase.InnerList.Add(baseEvent)
    End Sub

    Public Sub Remove(ByVal baseEvent As BaseEvent)
        MyBase.InnerList.Remove(baseEvent)
    End Sub

#End Region

#Region " Properties "

    Default Public ReadOnly Property Item(ByVal index As Integer) As BaseEvent
        Get
            Return CType(MyBase.InnerList(index), BaseEvent)
        End Get
    End Property

#End Region

End Class
End Namespace
