' Collects what describes a notification: a service type, a notification object and a set of
' address-book entries keyed by string. AddItem fills the set, and the AddBookItems property
' exposes it.
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities

Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Events

Public Class NotificationInfo

    Private _serviceType As eServiceType
    Private _AddBookItems As Dictionary(Of String, Object)
    Private _Notification As Notification

    Public Sub New()
        _AddBookItems = New Dictionary(Of String, Object)
    End Sub
    Public Sub AddItem(ByVal key As String, ByVal item As Object)
        ' A key that is already present is ignored, so the first item added under a key is kept.
        If Not _AddBookItems.ContainsKey(key) Then
            _AddBookItems.Add(key, item)
        End If
    End Sub

    Public Property ServiceType() As eServiceType
        Get
            Return _serviceType
        End Get
        Set(ByVal value As eServiceType)
            _serviceType = value
        End Set
    End Property

    Public Property Notification() As Notification
        Get
            Return _Notification
        End Get
        Set(ByVal value As Notification)
            _Notification = value
        End Set
    End Property

    Public ReadOnly Property AddBookItems() As Dictionary(Of String, Object)
        Get
            ' Returns the dictionary itself, so changes a caller makes to it change this object.
            Return _AddBookItems
        End Get
    End Property

End Class
