Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Devices
Imports System.Xml
Imports JALBERIO.FX.Common.JCDictionary

Public Class FrmNotification

    ''' <summary>
    ''' This group gets no group row of its own. Its contacts are still listed and are built with
    ''' the flag set to true.
    ''' </summary>
    Private Const ALONE_CNCT_GRP As String = "G0"

#Region " Attributes "
    Private _Notification As JALBERIO.FX.Events.Notification
    Private _Service As Devices.Services.Service
    Private _AddBook As JALBERIO.Common.AddressBook.IAddressBook
    Private _Treatment As JALBERIO.FX.Events.Notification
    Private _Tags As NotificationTags
#End Region

#Region " Class constructor "
    Public Sub New(ByVal stateName As String, ByVal notification As JALBERIO.FX.Events.Notification, ByVal service As Devices.Services.Service,
                    ByVal addBook As JALBERIO.Common.AddressBook.IAddressBook, ByVal notificationTags As XmlElement)
        InitializeComponent()
        ' The title becomes the service name followed by the designer text, for example "SMTP
        ' Notification  ".
        Me.Text = service.ToString & Space(1) & Me.Text
        'Platform's icons handling
        Me.Icon = JALBERIO.FX.UI.Trends.TrendsPlugInResManager.GetIcon(service.Type.ToString)
        Me.lblNotName.Text = stateName
        _Service = service
        _AddBook = addBook
        _Notification = notification
        Dim handler As New JALBERIO.FX.Events.EventMngrNodeBase
        ' The tags are built once from the XML here and are used only to highlight the message
        ' text.
        _Tags = handler.BuildEventNotificationTags(notificationTags)
    End Sub
#End Region

#Region " Public interface and events "
    ''' <summary>
    ''' This stays Nothing on Cancel and is set only by the OK handler.
    ''' </summary>
    Public ReadOnly Property Treatment() As JALBERIO.FX.Events.Notification
        Get
            Return _Treatment
        End Get
    End Property
#End Region

#Region " Methods and functions "
    Private Sub FrmNotification_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If _Service.Type <> eServiceType.Printer Then
            _AddContacts()
        Else
            _RelayoutForPrinter()
        End If

        'If there is no notification built then use the service configuration by default
        If _Notification Is Nothing Then
            'Fill out default behavior for the UI
            Me.txtMessage.Text = _Service.DefaultMessage
            If _Service.Type <> eServiceType.Printer AndAlso Me.dgvContacts.Rows.Count > 0 Then
                ' With no saved notification, the first row is preselected. That row may be a
                ' group row.
                CType(Me.dgvContacts.Rows.Item(0), ContactRow).Value = True
            End If
        Else
            'Otherwise, use the notification program in DB
            With _Notification
                'Fill out UI
                Me.txtMessage.Text = .Message
                'Select proper destination
                For Each contact As ContactRow In Me.dgvContacts.Rows
                    ' Each row whose key equals the stored destination is checked. If none match,
                    ' nothing is selected.
                    If contact.Key = _Notification.DestinationKey Then
                        contact.Value = True
                    End If
                Next
            End With
        End If
        ' This runs after the text is set, because assigning Text discards any earlier colouring.
        HighlightTags(Me.txtMessage.Text)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The grid is empty for printers because _AddContacts is skipped in Load. Any other
        ' service with no matching contacts also leaves Treatment as Nothing.
        If Me.dgvContacts.Rows.Count > 0 Then
            Dim contact As ContactRow
            ' Every checked row overwrites _Treatment, so the last checked row in grid order wins.
            ' If nothing is checked, Treatment stays Nothing even though the dialog closes with
            ' OK.
            For Each contact In Me.dgvContacts.Rows
                ' A row whose first cell is not a check box can never be a destination.
                If TypeOf contact.Cells(0) Is DataGridViewCheckBoxCell Then
                    If contact.Value Then
                        _Treatment = New JALBERIO.FX.Events.Notification(_Service.Type, Me.txtMessage.Text, contact.Key, contact.IsGroup)
                    End If
                End If
            Next
        Else
            'Only during the printer is the unique case where there is no contact in the table
            If _Service.Type = eServiceType.Printer Then
                _Treatment = New JALBERIO.FX.Events.Notification(_Service.Type, Me.txtMessage.Text, "", False)
            End If
        End If
    End Sub

    Private Sub _RelayoutForPrinter()
        'Remove the Contacts grouop
        Me.gboxNotCntc.Visible = False
        With Me
            'Update Form's height
            .Height -= Me.gboxNotCntc.Height
            .Height -= 7
        End With
        'Push the Folllowing buttons
        Me.btnOk.Location = New Point(Me.btnOk.Location.X, Me.gboxNotMsg.Location.Y + Me.gboxNotMsg.Height + 5)
        ' Both buttons move to y = 34 + 105 + 5 = 144, just below the message box, since the
        ' contacts box is hidden.
        Me.btnCancel.Location = New Point(Me.btnCancel.Location.X, Me.gboxNotMsg.Location.Y + Me.gboxNotMsg.Height + 5)
    End Sub

    Private Sub HighlightTags(ByVal notificationMessage As String)
        Dim selectionStart As Integer
        Dim messageTool As String
        For Each msgTag As NotificationTag In _Tags
            'get the toolName
            messageTool = msgTag.ToolName
            If notificationMessage.Contains(messageTool) Then
                'if so, where is it?
                selectionStart = notificationMessage.IndexOf(messageTool)
                Me.txtMessage.Select(selectionStart, messageTool.Length)
                Me.txtMessage.SelectionColor = Color.RoyalBlue
                Me.txtMessage.SelectionFont = New System.Drawing.Font(Me.txtMessage.Font, FontStyle.Bold)
                Me.txtMessage.DeselectAll()
            End If
        Next
    End Sub

#Region "Contacts"

    ''' <summary>
    ''' Create Contact for the System 
    ''' </summary>
    ''' <remarks>System    G0 --> A1 --> SMTP</remarks>
    Private Sub _AddContacts()
        Dim contact As ContactRow
        For Each group As JALBERIO.Common.AddressBook.IGroup In _AddBook.Groups
            If group.Key <> ALONE_CNCT_GRP Then
                contact = New ContactRow
                contact.BuildContactGroup(group, _Service)
                Me.dgvContacts.Rows.Add(contact)
            End If
            _BuildContacts(group)
        Next
    End Sub

    Private Sub _BuildContacts(ByVal group As JALBERIO.Common.AddressBook.IGroup)
        'Add physical subscribers
        Dim contact As ContactRow
        For Each physicalContact As JALBERIO.Common.AddressBook.IContact In group.Contacts
            ' Contacts with no property for this service type are left out of the grid.
            If physicalContact.GetProperty(_Service.Type) IsNot Nothing Then
                contact = New ContactRow
                ' The last argument is true only for contacts of the G0 group.
                contact.BuildContact(physicalContact, _Service, group.Key = ALONE_CNCT_GRP)
                Me.dgvContacts.Rows.Add(contact)
            End If
        Next
    End Sub


    Private Sub dgvContacts_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvContacts.CellClick
        'A contact has been clicked.  If we clicked on the check box part, then
        'set it activated and set all subscribers unactive
        Dim ValueChangedCell As DataGridViewCell
        ' Clicking an already checked box keeps it checked. Clicking an unchecked one checks it
        ' and clears every other check box, so at most one destination is selected.
        If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then
            'Get a reference to the modified cell
            ValueChangedCell = Me.dgvContacts.Rows.Item(e.RowIndex).Cells(e.ColumnIndex)

            'Verify the value changed and if cell is a checkbox
            If Not TypeOf ValueChangedCell Is DataGridViewCheckBoxCell Then
                'In no check box has been touched thne there is nothing
                'to do then exit
                Exit Sub
            End If
            'Verify if it was changing to selected or it is a unselection
            If CType(ValueChangedCell.Value, Boolean) Then
                'This is a unselection, so ensure that at least 1 destination is selected
                ValueChangedCell.Value = True
            Else
                'This is a selection, so deselect all previous ones
                ValueChangedCell.Value = True

                Dim contact As ContactRow
                Dim activatedCell As DataGridViewCell
                For Each contact In Me.dgvContacts.Rows
                    activatedCell = contact.Cells(0)
                    If TypeOf activatedCell Is DataGridViewCheckBoxCell AndAlso activatedCell IsNot ValueChangedCell Then
                        contact.Cells(0).Value = False
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#End Region

    Private Sub txtMessage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMessage.MouseUp

    End Sub

    Private Sub _ToolStripMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim eSenderName As String = CType(sender, ToolStripMenuItem).Name
        If eSenderName = eContactMenuItem.SelectAll.ToString() Then
            Me.txtMessage.Focus()
            Me.txtMessage.SelectAll()
        ElseIf eSenderName = eContactMenuItem.Cut.ToString Then
            Clipboard.SetText(Me.txtMessage.SelectedText)
            Me.txtMessage.Clear()
        ElseIf eSenderName = eContactMenuItem.Paste.ToString Then
            Me.txtMessage.Text = Clipboard.GetText()
        End If
    End Sub

End Class
