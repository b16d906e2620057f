''' <summary>
''' A dialog for one service that lets the user edit a notification message and pick one group or
''' contact from an address book as its destination. The constructor stores the service, the event
''' state, the address book and a fallback message. Load fills the labels, the message text and the
''' contact grid. Cell clicks keep at most one row checked. OK copies the checked row and the text
''' into SelectedContact and NotifyMessage, which the caller reads once the dialog returns OK.
''' </summary>
Public Class FrmNotification
    Private _state As JALBERIO.FX.Events.LogicEventState
    Private _service As JALBERIO.Common.Services.eServiceType
    Private _address As JALBERIO.Common.AddressBook.IAddressBook
    Private _defaultMessage As String
    Private _Message As String
    Private _stateName As String
    ''' <summary>
    ''' Set only by the OK handler, so it stays Nothing after Cancel, and also after OK when the
    ''' grid has no rows.
    ''' </summary>
    Private _Selcontact As ContactRow

    ''' <summary>
    ''' Index of the check box column that marks the chosen destination.
    ''' </summary>
    Private Const ENABLE_COL As Int16 = 0

    Public Sub New(ByVal service As JALBERIO.Common.Services.eServiceType, ByVal stateName As String, ByVal state As JALBERIO.FX.Events.LogicEventState, ByVal oAddressBook As JALBERIO.Common.AddressBook.IAddressBook, ByVal Message As String)
        InitializeComponent()
        _state = state
        _stateName = stateName
        _service = service
        _address = oAddressBook
        _defaultMessage = Message
    End Sub

    Public ReadOnly Property NotifyMessage() As String
        Get
            Return _Message
        End Get
    End Property
    Public ReadOnly Property SelectedContact() As ContactRow
        Get
            Return _Selcontact
        End Get
    End Property
    Private Sub FrmNotification_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Application.EnableVisualStyles()
        Me.Text += _service.ToString
        ' Only SMS and MMS rename the third column header; other services keep the designer's
        ' text.
        Select Case _service
            Case JALBERIO.Common.Services.eServiceType.GSM_SMS
                dgvContact.Columns(2).HeaderText = "Phone Number"
            Case JALBERIO.Common.Services.eServiceType.GSM_MMS
                dgvContact.Columns(2).HeaderText = "Phone Number"
        End Select
        ' The message comes from the state's treatment for this service if the state, its
        ' Treatments and that entry all exist; otherwise the constructor's default message is
        ' used.
        If Not _state Is Nothing Then
            lblDisplayName.Text = _state.DisplayName
            lblName.Text = _stateName
            If _state.Treatments Is Nothing Then
                txtMessage.Text = _defaultMessage
            ElseIf _state.Treatments(_service) Is Nothing Then
                txtMessage.Text = _defaultMessage
            Else
                txtMessage.Text = _state.Treatments(_service).Message
            End If
        Else
            txtMessage.Text = _defaultMessage
        End If
        If Not _address Is Nothing Then
            _addContact()
        End If
        Me.Refresh()
    End Sub

    Private Sub btOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        _Selcontact = _selectedContact()
        ' An empty grid lets OK through with no contact, but a filled grid requires a checked row.
        If _Selcontact Is Nothing AndAlso dgvContact.Rows.Count > 0 Then
            MessageBox.Show("Select a contact.", "Events", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        _Message = txtMessage.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' The form is hidden rather than closed, unlike Cancel, and the caller reads NotifyMessage
        ' and SelectedContact after this.
        Me.Hide()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub _addContact()
        Dim bCompatible As Boolean
        dgvContact.Rows.Clear()
        Dim key As String
        ' The destination key of the existing treatment is handed to each row so the earlier
        ' choice can start checked; it is Nothing when there is no treatment.
        If Not _state Is Nothing AndAlso Not _state.Treatments Is Nothing AndAlso Not _state.Treatments(_service) Is Nothing Then
            key = _state.Treatments(_service).DestinationKey
        Else
            key = Nothing
        End If
        For Each g As JALBERIO.Common.AddressBook.IGroup In _address.Groups
            ' The "G0" group gets no row of its own, but its contacts are still listed because the
            ' inner loop sits outside this If.
            If Not g.Key = "G0" Then 'Not Show Master Group
                If key = g.Key Then
                    bCompatible = True
                Else
                    bCompatible = False
                End If
                Dim row As New ContactRow(g, bCompatible)
                dgvContact.Rows.Add(row)
            End If
            For Each c As JALBERIO.Common.AddressBook.IContact In g.Contacts
                ' A contact is listed only if it has a property for this service.
                If Not c.GetProperty(_service) Is Nothing Then
                    Dim row As New ContactRow(c, _service, g.Key, key)
                    dgvContact.Rows.Add(row)
                End If
            Next
        Next
    End Sub
    Private Function _selectedContact() As ContactRow
        For Each row As ContactRow In dgvContact.Rows
            ' Only check box cells count, and the first checked row in grid order is returned.
            If TypeOf (row.Cells(ENABLE_COL)) Is DataGridViewCheckBoxCell AndAlso row.Cells(ENABLE_COL).Value = True Then
                Return row
            End If
        Next
        Return Nothing
    End Function
    Private Sub dgvContact_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvContact.CellClick
        ' Clicks on the header row (index -1) or on any other column are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex <> ENABLE_COL Then Return
        Dim row As ContactRow = dgvContact.Rows(e.RowIndex)
        If Not TypeOf (row.Cells(ENABLE_COL)) Is DataGridViewCheckBoxCell Then Return
        ' The Enable column is read-only, so this alone ticks the box (Mono clicks a cell before its box toggles).
        ' Clicking an already checked box does nothing, so once a row is picked one stays checked.
        If row.Cells(ENABLE_COL).Value = False Then
            row.Cells(ENABLE_COL).Value = True
            ' Unchecking every other row keeps the single-selection rule that _selectedContact
            ' relies on.
            _deselect(row.Index)
        End If
    End Sub
    Private Sub _deselect(ByVal iRowIdx As Int16)
        For Each row As ContactRow In dgvContact.Rows
            If row.Index <> iRowIdx AndAlso TypeOf (row.Cells(ENABLE_COL)) Is DataGridViewCheckBoxCell Then
                row.Cells(ENABLE_COL).Value = False
            End If
        Next
    End Sub
End Class
