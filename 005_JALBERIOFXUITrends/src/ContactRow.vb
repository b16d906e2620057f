Imports JALBERIO.Common.AddressBook

''' <summary>
''' Destination row of the notification window: the choice, the name and the address for the service. A group and a
''' contact outside groups can be chosen; a contact of a group is listed under it only.
''' </summary>
Public Class ContactRow
    Inherits DataGridViewRow

    Private _key As String
    Private _isGroup As Boolean

    Public Sub BuildContactGroup(ByVal group As IGroup, ByVal service As Devices.Services.Service)
        _key = group.Key
        _isGroup = True
        Cells.AddRange(New DataGridViewCheckBoxCell(), New DataGridViewTextBoxCell(), New DataGridViewTextBoxCell())
        Cells(0).Value = False
        Cells(1).Value = group.ToString()
        Cells(2).Value = ""
    End Sub

    Public Sub BuildContact(ByVal contact As IContact, ByVal service As Devices.Services.Service, ByVal alone As Boolean)
        _key = contact.Key
        _isGroup = False
        If alone Then
            Cells.Add(New DataGridViewCheckBoxCell())
            Cells(0).Value = False
        Else
            Cells.Add(New DataGridViewTextBoxCell())
        End If
        Cells.AddRange(New DataGridViewTextBoxCell(), New DataGridViewTextBoxCell())
        Cells(1).Value = contact.Name
        Cells(2).Value = contact.GetProperty(service.Type).Address
    End Sub

    ''' <summary>
    ''' Whether the row is the chosen destination.
    ''' </summary>
    Public Property Value() As Boolean
        Get
            Return TypeOf Cells(0) Is DataGridViewCheckBoxCell AndAlso CBool(Cells(0).Value)
        End Get
        Set(ByVal value As Boolean)
            Cells(0).Value = value
        End Set
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property IsGroup() As Boolean
        Get
            Return _isGroup
        End Get
    End Property

End Class
