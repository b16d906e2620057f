' Builds the three grid cells for an address book row, either a group or a contact, and keeps its
' key for RetriveContactKey. Cell 0 is a check box or blank text, cell 1 an icon with the name,
' and cell 2 the contact's address for a service type.
Option Strict On
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Services

Public Class ContactRow
    Inherits DataGridViewRow

    Private Const G0 As String = "G0"
    Private _ContactCells() As DataGridViewCell
    Private _key As String

    Public Sub New(ByVal group As IGroup, ByVal bEnable As Boolean)
        MyBase.New()
        Dim strName As String = "Group"
        ' The first cell's check box carries bEnable, cell 1 becomes for example "Group3" for
        ' index 3, and cell 2 stays empty.
        _ContactCells = {New DataGridViewCheckBoxCell, New DataGridViewTextBoxCell, New DataGridViewTextBoxCell}
        _ContactCells(0).Value = bEnable
        _ContactCells(1) = New ImgTextCell(My.Resources.EventsImg.Group)
        _ContactCells(1).Value = strName & group.Index.ToString.Trim
        _key = group.Key
        Me.Cells.AddRange(_ContactCells)

    End Sub

    Public Sub New(ByVal contact As IContact, ByVal serviceType As eServiceType, ByVal strGroupKey As String, ByVal notifyKey As String)
        MyBase.New()
        Dim iIndent As Integer

        _ContactCells = {New DataGridViewCheckBoxCell, New DataGridViewTextBoxCell, New DataGridViewTextBoxCell}
        Dim MyContact As IContact = contact

        _key = contact.Key
        ' Contacts outside group "G0" get a blank first cell with no check box and an indented
        ' name; inside G0 the box is ticked only for the contact whose key equals notifyKey.
        If strGroupKey <> G0 Then
            _ContactCells(0) = New DataGridViewTextBoxCell
            _ContactCells(0).Value = ""
        Else
            If contact.Key = notifyKey Then
                _ContactCells(0).Value = True
            Else
                _ContactCells(0).Value = False
            End If

        End If

        iIndent = 0
        If strGroupKey <> G0 Then iIndent = 1
        _ContactCells(1) = New ImgTextCell(My.Resources.EventsImg.Contact, iIndent)
        _ContactCells(1).Value = contact.Name
        _ContactCells(2).Value = contact.GetProperty(serviceType).Address
        Me.Cells.AddRange(_ContactCells)

    End Sub

    Friend ReadOnly Property RetriveContactKey() As String
        Get
            Return (_key)
        End Get
    End Property
    Friend ReadOnly Property ContactName() As String
        Get
            ' Reads the text in cell 1, so a group row returns its "GroupN" label rather than a
            ' contact name.
            Return CStr(_ContactCells(1).Value)
        End Get
    End Property

End Class
