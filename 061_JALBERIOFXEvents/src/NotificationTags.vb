' Typed list of NotificationTag items; Add writes to InnerList, bypassing the CollectionBase
' hooks, and Item casts back, throwing for an index outside 0 to Count - 1.
Namespace JALBERIO.FX.Events
Public Class NotificationTags
    Inherits System.Collections.CollectionBase

#Region " Methods "

    Sub New()
        MyBase.New()
    End Sub

    Public Sub Add(ByVal notificationTag As NotificationTag)
        MyBase.InnerList.Add(notificationTag)
    End Sub

#End Region

#Region " Properties "

    Default Public ReadOnly Property Item(ByVal index As Integer) As NotificationTag
        Get
            Return CType(MyBase.InnerList(index), NotificationTag)
        End Get
    End Property

#End Region
End Class
End Namespace
