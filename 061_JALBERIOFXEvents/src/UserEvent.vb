' Abstract base for events tied to an item key: ItemKey, EventKey and SetKey all read or write one
' field, so a key set through any of them is seen by the others. Subclasses must supply Type.
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Services
Namespace JALBERIO.FX.Events
<Serializable()> _
Public MustInherit Class UserEvent
    Inherits BaseEvent

    Private _itemKey As String

    ''' <summary>
    ''' Leaves the key Nothing until EventKey or SetKey assigns it.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Public Sub New(ByVal name As String, ByVal key As String, ByVal priorities() As NotificationPriority)
        MyBase.New(name, priorities)
        _itemKey = key
    End Sub

    Public ReadOnly Property ItemKey() As String
        Get
            Return _itemKey
        End Get
    End Property

    Public Overrides Property EventKey() As String
        Get
            Return _itemKey
        End Get
        Set(ByVal value As String)
            _itemKey = value
        End Set
    End Property

    Public Sub SetKey(ByVal itemKey As String)
        _itemKey = itemKey
    End Sub

    Public MustOverride Overrides ReadOnly Property Type() As eEventType

End Class
End Namespace
