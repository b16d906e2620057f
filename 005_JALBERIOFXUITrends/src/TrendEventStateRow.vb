' Builds one grid row for a trend event state: a disabled name cell, a fixed ticked enable box for
' state value 0, then one cell per usable service. Services that contacts can use get a combo box
' listing "(None)" plus address-book groups or contacts. The other services get a check box. Each
' service cell's Tag carries a NotificationInfo with the service type and its current
' notification. StateIndex and DisableAllCells rely on the state index and column order that Build
' sets up.
Imports JALBERIO.FX.Events
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Trends
Imports System.Windows.Forms
Imports JALBERIO.Common.Items


''' <summary>
''' Grid row showing the notifications of one trend event state.
''' </summary>
Public Class TrendEventStateRow
    Inherits DataGridViewRow

    ''' <summary>
    ''' First combo entry, and the value shown when the service has no notification or no address
    ''' book is given.
    ''' </summary>
    Private Const NO_TREATMENT As String = "(None)"

    ''' <summary>
    ''' State value taken from IState at the end of Build. DisableAllCells uses 0 to keep the enable
    ''' box locked.
    ''' </summary>
    Private _stateIndex As Integer
    ''' <summary>
    ''' True after Build disabled the service cells of a disabled state, or after
    ''' DisableAllCells(True).
    ''' </summary>
    Private _cellsDisabled As Boolean


    ''' <summary>
    ''' Cell order is name, then the enable box only for state value 0, then services in collection
    ''' order minus skipped ones. Column positions therefore depend on the state and on the services
    ''' present.
    ''' </summary>
    Public Sub Build(ByVal state As TrendEventState, ByVal services As Devices.Services.Services, ByVal addBook As IAddressBook)
        'State Cell
        Dim stateCell As New DataGridViewTextBoxCell
        stateCell.Value = state.Name
        Cells.Add(stateCell)
        TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, stateCell)


        'Enable Checkbox
        If CType(state, IState).Value = 0 Then
            ' State 0 is always on: its box shows ticked and cannot be changed. A disabled state 0
            ' is switched on and set to broadcast here, which changes the passed state object.
            Dim cellEnable As New DataGridViewExtendedCheckBox
            cellEnable.Value = True
            cellEnable.Enabled = False

            If Not state.IsEnabled Then
                state.IsEnabled = True
                state.IsBroadcast = True
            End If

            Cells.Add(cellEnable)
            TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, cellEnable)
        End If

        ' Without services, the row holds only the name cell and, for state 0, the enable box.
        If services Is Nothing Then Exit Sub

        Dim svc As Devices.Services.Service
        Dim serviceCell As DataGridViewCell
        Dim notifyInfo As NotificationInfo
        Dim style As eDgvCellStyle
        For Each svc In services
            ' Reset for each service. It becomes eDisable when no group uses the service or the
            ' state is disabled.
            style = eDgvCellStyle.eNormal
            'Not allowing Panel service for TrendEvents
            If svc.Type = eServiceType.LCD Then
                Continue For
            ElseIf svc.Type = eServiceType.Printer Then
                ' State value 1 gets no printer cell, so rows for different states can hold
                ' different numbers of cells.
                If CType(state, IState).Value = 1 Then
                    'Printer Notification only to alarm states
                    Continue For
                End If
            End If

            ' Services usable by contacts need a destination, hence a combo. The rest are a check
            ' box that is ticked when a treatment exists for the service.
            If svc.CanBeUsedByContacts Then
                ' When no group uses the service, a disabled text cell stands in and keeps the
                ' column in place.
                If _IsServiceEnable(svc.Type, addBook) Then
                    serviceCell = New DataGridViewComboBoxCell
                    notifyInfo = New NotificationInfo
                    notifyInfo.ServiceType = svc.Type
                    ' The Tag must be set before _AddCellItems, which fills the NotificationInfo
                    ' it finds there.
                    serviceCell.Tag = notifyInfo

                    _AddCellItems(CType(serviceCell, DataGridViewComboBoxCell), svc.Type, addBook)
                    ' The value matches a list entry because both come from the same group or
                    ' contact ToString text.
                    serviceCell.Value = _SetCurrentValue(svc.Type, state.Treatments, addBook)
                    serviceCell.ToolTipText = "Right click to edit notification"

                    If Not state.Treatments Is Nothing Then
                        CType(serviceCell.Tag, NotificationInfo).Notification = state.Treatments(svc.Type)
                    End If
                Else
                    serviceCell = New DataGridViewTextBoxCell
                    serviceCell.ToolTipText = "No contacts or groups are defined in address book"
                    style = eDgvCellStyle.eDisable
                End If
            Else
                serviceCell = New DataGridViewExtendedCheckBox
                serviceCell.Value = _SetCurrentValue(svc.Type, state.Treatments)
                notifyInfo = New NotificationInfo
                notifyInfo.ServiceType = svc.Type
                serviceCell.Tag = notifyInfo

                If Not state.Treatments Is Nothing Then
                    notifyInfo.Notification = state.Treatments(svc.Type)
                End If
            End If

            Cells.Add(serviceCell)
            ' A disabled state greys every service cell, whatever style was chosen above.
            If state.IsEnabled = False Then
                style = eDgvCellStyle.eDisable
                _cellsDisabled = True
            End If

            TrendCellStyle.SetStyle(style, serviceCell)
        Next

        Me._stateIndex = CType(state, IState).Value
    End Sub

    ''' <summary>
    ''' If called with "disable=true", disables the service combo boxes and check boxes to prevent
    ''' user selection. If called with "disable=false", enables them again (except the enable check box
    ''' of the first state) and it is up to the user to select the services.
    ''' </summary>
    ''' <param name="disable"></param>
    Public Sub DisableAllCells(ByVal disable As Boolean)
        Dim cell As DataGridViewCell

        If disable Then
            _cellsDisabled = True

            For Each cell In Cells
                If TypeOf cell Is DataGridViewComboBoxCell Or TypeOf cell Is DataGridViewCheckBoxCell Then
                    TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, cell)
                End If
            Next

        Else
            _cellsDisabled = False

            For Each cell In Cells
                ' Cells(1) is the locked enable box only when the state value is 0. For other
                ' states Cells(1) is a service cell and is re-enabled like the rest.
                If TypeOf cell Is DataGridViewComboBoxCell OrElse (TypeOf cell Is System.Windows.Forms.DataGridViewCheckBoxCell And (cell IsNot Cells(1) Or _stateIndex <> 0)) Then
                    TrendCellStyle.SetStyle(eDgvCellStyle.eNormal, cell)
                End If
            Next
        End If
    End Sub

    Public ReadOnly Property AreCellsDisabled() As Boolean
        Get
            Return _cellsDisabled
        End Get
    End Property

    Public ReadOnly Property StateIndex() As Integer
        Get
            Return _stateIndex
        End Get
    End Property

    ''' <summary>
    ''' Contacts of group "G0" are listed one by one. Any other group is listed once, at its first
    ''' contact with a property for the service, after which its loop stops. For example, a group
    ''' with two such contacts appears once. Each entry's text is also registered in the
    ''' NotificationInfo, so a chosen string maps back to its contact or group.
    ''' </summary>
    Private Sub _AddCellItems(ByVal cell As DataGridViewComboBoxCell, ByVal serviceType As eServiceType, ByVal addBook As IAddressBook)
        cell.Items.Add(NO_TREATMENT)
        Dim notifyInfo As NotificationInfo = CType(cell.Tag, NotificationInfo)
        Dim group As IGroup
        Dim contact As IContact


        For Each group In addBook.Groups()
            For Each contact In group.Contacts()
                If Not (contact.GetProperty(serviceType) Is Nothing) Then
                    If group.Key = "G0" Then
                        cell.Items.Add(contact.ToString())
                        notifyInfo.AddItem(contact.ToString(), contact)
                    Else
                        cell.Items.Add(group.ToString())
                        notifyInfo.AddItem(group.ToString(), group)
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' True as soon as any group reports using the service. No address book means False.
    ''' </summary>
    Private Function _IsServiceEnable(ByVal serviceType As eServiceType, ByVal addBook As IAddressBook) As Boolean
        If addBook Is Nothing Then Return False

        Dim grp As IGroup
        For Each grp In addBook.Groups
            If grp.UsesService(serviceType) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Turns the stored destination key into display text. A group key goes through GetGroup, and a
    ''' contact key goes through group "G0", giving the same texts that _AddCellItems listed.
    ''' </summary>
    Private Function _SetCurrentValue(ByVal serviceType As eServiceType, ByVal treatments As Notifications, ByVal addBook As IAddressBook) As String
        If treatments Is Nothing OrElse addBook Is Nothing Then Return NO_TREATMENT

        If Not treatments(serviceType) Is Nothing Then
            Dim key As String = treatments(serviceType).DestinationKey
            If treatments(serviceType).DestinationGroup Then
                Return addBook.GetGroup(key).ToString
            Else
                Return addBook.GetGroup("G0").GetContact(key).ToString
            End If
        Else
            Return NO_TREATMENT
        End If
    End Function

    ''' <summary>
    ''' Check-box overload: True only when the treatments hold an entry for the service.
    ''' </summary>
    Private Function _SetCurrentValue(ByVal serviceType As eServiceType, ByVal treatments As Notifications) As Boolean
        If treatments Is Nothing Then Return False

        If Not treatments(serviceType) Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
