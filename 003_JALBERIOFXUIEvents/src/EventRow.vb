' Builds one grid row for an event from a caller-supplied array of template cells, filling the
' application item name, event name and flags, and keeps the event and its item for EventItem and
' LikedItem. The constructor writes cells by fixed index (0 item, 1 name, 2 send-UI, 3
' acknowledge, 4 notify way) and fills indexes 3 and 4 only when the template has that many cells.
' When the event isn't broadcast, the extra combo cells tagged with index 4 are greyed out and
' made read-only. _GetIcon picks the item's icon from its kind, direction, permanence and field
' flag.
Option Strict On
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Items
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Public Class EventRow
    Inherits DataGridViewRow

    Const PRI_BROAD As String = "Broadcast"
    Const PRI_PRIOR As String = "Priorized"
    Const PRI_LOW As String = "4 (Low)"
    Const PRI_HIG As String = "1 (High)"
    Const PRI_SEC As String = "2"
    Const PRI_TER As String = "3"
    Const SYS_TYPE As String = "(System Event)"

    ''' <summary>
    ''' Positions of cells in the template; a template may end after CEL_SENDUI_IDX, so the later
    ''' positions are checked against Cells.Count before use.
    ''' </summary>
    Const CEL_AP_NAME_IDX As Int16 = 0
    Const CEL_NAME_IDX As Int16 = 1
    Const CEL_SENDUI_IDX As Int16 = 2
    Const CEL_ACK_IDX As Int16 = 3
    Const CEL_NOTY_WAY_IDX As Int16 = 4

    ''' <summary>
    ''' Maximum number of characters a user may type into the event name cell.
    ''' </summary>
    Const MAX_DIM As Int16 = 30

    Private _event As BaseEvent
    Private _item As IApplicationItem
    Dim _sNotify() As String = {PRI_BROAD, PRI_PRIOR}
    Dim _sPriority() As String = {PRI_HIG, PRI_SEC, PRI_TER, PRI_LOW}

    ''' <summary>
    ''' Leaves the event and item as Nothing, so EventItem and LikedItem return Nothing for such a
    ''' row.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oEvent As BaseEvent, ByVal item As IApplicationItem, ByVal rowtemplate() As DataGridViewCell)
        MyBase.New()

        _event = oEvent
        _item = item

        ' A null item marks a system event. The template's first cell is kept and shows "(System
        ' Event)" without an icon. The icon cell replaces the template's before the cells are added
        ' (Mono's cell collection inserts on an indexed set).
        If (item IsNot Nothing) Then
            rowtemplate(CEL_AP_NAME_IDX) = New ImgTextCell(_GetIcon(_item))
        End If
        ' The template's own cell instances become this row's cells, and the icon cell is written
        ' into the caller's array, so each row needs a freshly built array.
        Cells.AddRange(rowtemplate)

        If (item IsNot Nothing) Then
            Cells(CEL_AP_NAME_IDX).Value = item.CompleteName
        Else
            Cells(CEL_AP_NAME_IDX).Value = SYS_TYPE
        End If

        Cells(CEL_NAME_IDX).Value = oEvent.Name
        ' DirectCast needs the template's cell 1 to be a DataGridViewTextBoxCell, or this throws.
        DirectCast(Cells(CEL_NAME_IDX), DataGridViewTextBoxCell).MaxInputLength = MAX_DIM

        Cells(CEL_SENDUI_IDX).Value = oEvent.SendUI

        ' A three-cell template stops here, and a four-cell template gets only the acknowledge
        ' flag.
        If (Cells.Count > CEL_ACK_IDX) Then
            Cells(CEL_ACK_IDX).Value = oEvent.AckRequired
            If (Cells.Count > CEL_NOTY_WAY_IDX) Then
                If (oEvent.Broadcast) Then
                    Cells(CEL_NOTY_WAY_IDX).Value = PRI_BROAD
                Else
                    Cells(CEL_NOTY_WAY_IDX).Value = PRI_PRIOR
                End If

                If (Not oEvent.Broadcast) Then
                    For i As Integer = CEL_NOTY_WAY_IDX + 1 To Cells.Count - 1
                        ' A cell whose Tag is Nothing converts to 0 and is skipped; a cell tagged
                        ' with 4 must be a DataGridViewComboBoxCell for the cast below.
                        If CType(Cells(i).Tag, Int16) = CEL_NOTY_WAY_IDX Then
                            'Deactive the combo in case you select a Event Say, for instance 'Outdoor Detected'
                            CType(Cells(i), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                            Cells(i).ReadOnly = True
                            Cells(i).Style.BackColor = System.Drawing.Color.LightGray
                            Cells(i).Style.SelectionBackColor = System.Drawing.Color.LightGray
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Friend Overloads ReadOnly Property EventItem() As IEvent
        Get
            Return (_event)
        End Get
    End Property

    Friend ReadOnly Property LikedItem() As IApplicationItem
        Get
            Return (_item)
        End Get
    End Property

    ''' <summary>
    ''' Example: a non-permanent network input that is a field item gets FieldIn, and the same item
    ''' as an output gets FieldOut. A network item with a direction other than input or output
    ''' reaches the final Return Nothing, while a device item with any non-input direction gets the
    ''' output icons.
    ''' </summary>
    Private Function _GetIcon(ByVal oItem As IApplicationItem) As System.Drawing.Icon
        If (TypeOf (oItem) Is INetworkItem) Then
            Dim oNetItem As INetworkItem = CType(oItem, INetworkItem)
            If (oNetItem.Direction = eDirection.Input) Then
                If (oNetItem.IsPermanent) Then
                    If (oItem.IsFieldItem) Then Return My.Resources.EventsImg.FiledCp
                    Return My.Resources.EventsImg.Permanent
                Else
                    If (oItem.IsFieldItem) Then Return My.Resources.EventsImg.FieldIn
                    Return My.Resources.EventsImg.VolatileIn
                End If
            ElseIf (oNetItem.Direction = eDirection.Output) Then
                If (oItem.IsFieldItem) Then Return My.Resources.EventsImg.FieldOut
                Return My.Resources.EventsImg.VolatileOut
            End If
        ElseIf (TypeOf (oItem) Is IDeviceItem) Then
            Dim oDevItem As IDeviceItem = CType(oItem, IDeviceItem)
            If (oDevItem.Direction = eDirection.Input) Then
                If (Not oDevItem.IsPermanent) Then
                    If (oItem.IsFieldItem) Then Return My.Resources.EventsImg.FieldIn
                    Return My.Resources.EventsImg.VolatileIn
                Else
                    If (oItem.IsFieldItem) Then Return My.Resources.EventsImg.FiledCp
                    Return My.Resources.EventsImg.Permanent
                End If
            Else
                If (oItem.IsFieldItem) Then Return My.Resources.EventsImg.FieldOut
                Return My.Resources.EventsImg.VolatileOut
            End If
        ElseIf (TypeOf (oItem) Is IObjectItem AndAlso oItem.Direction = eDirection.Output) Then
            'Event can be only Object Type OUT (To Field). Not IN
            Return My.Resources.EventsImg.VolatileOut
        Else
            ' Any other item, including an object item whose direction isn't output, gets the
            ' Failed icon.
            Return My.Resources.EventsImg.Failed
        End If
        Return Nothing
    End Function

End Class
