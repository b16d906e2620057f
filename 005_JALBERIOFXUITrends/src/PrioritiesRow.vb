#Region " Imports "

Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Devices
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Events

Imports System.Windows.Forms

#End Region

''' <summary>
''' PrioritiesRow
''' </summary>
Public Class PrioritiesRow
    Inherits DataGridViewRow

#Region "Member Variables"
    Private m_nLowestPriority As Short

#End Region

#Region "Methods"

    ''' <summary>
    ''' One header cell plus one combo per non-panel service. The choices run from "1 (Highest)"
    ''' to "N (Lowest)", where N is the number of non-panel services.
    ''' </summary>
    Public Sub BuildRow(ByVal priority() As NotificationPriority, ByVal services As Devices.Services.Services)
        Dim bHasEmailService As Boolean
        Dim x As Integer
        Dim nextPriority As Integer = 1
        ' Upper bound of the priority list, for example 5 services including Panel give 3,
        ' which means 4 entries.
        Dim nFirstCell As Integer = services.Count - 1
        'The panel service is not always present in the services collection,
        'so it is only left out of the priorities when it is there
        If Not services(eServiceType.LCD) Is Nothing Then nFirstCell -= 1

        'Build column with cmbO items
        Dim strNumbers(nFirstCell) As String
        Dim bNextIsLog As Boolean

        For x = 0 To services.Count - 1
            If services(x).Type <> eServiceType.LCD Then
                ' CInt(True) is -1 in VB, so every entry after the Panel moves down one slot.
                ' For Email, Panel, Printer, Log the list fills slots 0, 1, 2 with "1", "2",
                ' "3".
                strNumbers(x + CInt(bNextIsLog)) = (nextPriority).ToString
                nextPriority += 1
            Else
                bNextIsLog = True
            End If
        Next

        'Manipulating cmbO Items if necessary
        strNumbers(0) = "1 (Highest)"
        If strNumbers.Length > 1 Then strNumbers(strNumbers.Length - 1) &= " (Lowest)"

        ' The upper bound is Length, giving the header cell plus one cell per priority.
        Dim dgvCells(strNumbers.Length) As DataGridViewCell

        'Build first cell with services
        dgvCells(0) = New DataGridViewTextBoxCell
        dgvCells(0).Value = "Priority"
        ' Tag -1 marks the header. Service cells carry their eServiceType in Tag.
        dgvCells(0).Tag = -1
        x = 1
        Dim emailService As Devices.Services.Service = Nothing
        For Each serv As Devices.Services.Service In services
            If serv.Type = eServiceType.Email Then
                emailService = serv
                bHasEmailService = True
                Exit For
            End If
        Next

        ' The lowest priority equals the number of entries, for example 4 services give 4.
        m_nLowestPriority = CShort(strNumbers.Length)
        ' If a non-email service holds the lowest priority or a number past it in the saved data,
        ' all saved priorities are dropped and every service falls back to its default.
        If bHasEmailService And priority IsNot Nothing Then
            'Once the user assigns a log priority to the e-mail service, the email service can no longer be assigned to the lowest priority.
            'The only comfortable fix is this one, enabling the lastpriority this late in the game when this condition is met
            For Each prio As NotificationPriority In priority
                If prio.priority >= m_nLowestPriority Then
                    If prio.serviceType <> eServiceType.Email Then
                        priority = Nothing
                    End If
                End If
            Next
        End If

        For Each serv As Devices.Services.Service In services
            If serv.Type <> eServiceType.LCD Then
                dgvCells(x) = New DataGridViewComboBoxCell
                dgvCells(x).Tag = serv.Type

                ' Non-email services get the list without its last entry, so only Email can
                ' take the lowest priority.
                If (bHasEmailService) And (serv.Type <> eServiceType.Email) Then
                    Dim strLocal((strNumbers.Length - 2)) As String

                    System.Array.Copy(strNumbers, strLocal, strNumbers.Length - 1)
                    CType(dgvCells(x), DataGridViewComboBoxCell).Items.AddRange(strLocal)
                Else
                    CType(dgvCells(x), DataGridViewComboBoxCell).Items.AddRange(strNumbers)
                End If
                If Not priority Is Nothing Then
                    For lIndex As Integer = 0 To priority.Length - 1
                        If priority(lIndex).serviceType = serv.Type Then
                            _SetDisplayValue(priority(lIndex).priority, CType(dgvCells(x), DataGridViewComboBoxCell))
                            dgvCells(x).Tag = priority(lIndex).serviceType
                        End If
                    Next
                Else
                    _SetDisplayValue(serv.DefaultPriority, CType(dgvCells(x), DataGridViewComboBoxCell))
                    dgvCells(x).Tag = serv.Type
                End If
                x += 1
            End If
        Next

        Cells.AddRange(dgvCells)
        TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, dgvCells(0))
    End Sub

    ''' <summary>
    ''' Gives the first other cell that shares the changed cell's text the smallest number whose
    ''' digit no cell starts with. For example, with "1 (Highest)", "2", "3 (Lowest)", setting
    ''' the third cell to "2" moves the second to "3 (Lowest)".
    ''' </summary>
    Public Sub RemapPriority(ByVal cellChanged As DataGridViewCell)
        'THIS FUNCTION IS HELL. TAKE CARE IF YOU TOUCH.'
        Dim nextPriority As Integer = 1
        Dim found As Boolean
        Dim cellstring As String = cellChanged.Value.ToString
        For Each cell As DataGridViewCell In Cells
            If cell IsNot cellChanged AndAlso cell.Value IsNot Nothing AndAlso cell.Value.ToString = cellstring Then
                Do
                    found = False
                    For x As Integer = 1 To Cells.Count - 1
                        ' Only the first character is compared, so matching holds for
                        ' priorities 1 to 9.
                        If Cells(x).Value IsNot Nothing AndAlso GetChar(Cells(x).Value.ToString, 1) = nextPriority.ToString Then
                            found = True
                            nextPriority += 1
                            Exit For
                        End If
                    Next
                Loop While found = True
                _SetDisplayValue(nextPriority, CType(cell, DataGridViewComboBoxCell))
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    '''   Sets the priority as cell value.
    ''' </summary>
    ''' <remarks>This will bump the priority but it will append ' (Highest)' or ' (Lowest)' to it.
    '''  May make more sense to have two extra strings in the cmbO but yeah.. this is more fun</remarks>
    Private Sub _SetDisplayValue(ByVal val As Integer, ByVal cell As DataGridViewComboBoxCell)
        ' Values above the lowest are clamped to it. The suffixes must match the item texts
        ' built in BuildRow so the combo accepts the value.
        Const highest As Integer = 1
        Dim lowest As Integer = m_nLowestPriority

        If val > lowest Then val = lowest
        If val = highest Then
            cell.Value = val.ToString & " (Highest)"
        ElseIf val = lowest Then
            cell.Value = val.ToString & " (Lowest)"
        Else
            cell.Value = val.ToString
        End If

    End Sub

#End Region

End Class
