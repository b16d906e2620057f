' Grid row bound to one event state, with cells taken in order from the caller's template. Cell 0
' shows whether the state is enabled, cell 1 shows "value , name", and cell 2 holds the editable
' display name. Each cell from index 3 matches the service at the same position in aServices.
' Checkbox service cells are read-only and show whether the state has an Acknowledge treatment.
' Combo cells show the contact whose key matches the treatment's destination.
Imports JALBERIO.FX.Services
Imports JALBERIO.FX.Events
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.AddressBook


Public Class StateRow
    Inherits DataGridViewRow

    Private Const CEL_ENABLE_IDX As Short = 0
    Private Const CEL_NAME_IDX As Short = 1
    Private Const CEL_DISP_IDX As Short = 2
    Private Const CEL_SERV_FST_IDX As Short = 3
    Private Const DEF_NUM_CELLS As Short = 2
    Private Const MAX_DIM As Short = 30

    Private _state As LogicEventState
#Region "Constructor"
    Public Sub New(ByVal state As LogicEventState, ByVal aServices() As eServiceType, _
                   ByVal cellstemplate() As DataGridViewCell)

        Dim combo As New ComboBox

        ' Init row cells
        ' Add a clone copy of the template cells.
        Me.Cells.AddRange(cellstemplate)

        Me._state = state

        Me.Cells(CEL_ENABLE_IDX).Value = Me._state.IsEnabled
        ' For example, a state with value 3 named Alarm shows "3 , Alarm".
        Me.Cells(CEL_NAME_IDX).Value = Me._state.Value & " , " & Me._state.Name
        Me.Cells(CEL_DISP_IDX).Value = Me._state.DisplayName
        ' Display names are limited to 30 characters of input.
        CType(Me.Cells(CEL_DISP_IDX), DataGridViewTextBoxCell).MaxInputLength = MAX_DIM

        If (Me.Cells.Count > CEL_SERV_FST_IDX) Then

            ' The template must hold at least three cells plus one for each service, because each
            ' index in aServices addresses the cell three places after it.
            For nIdx As Int16 = 0 To aServices.Length - 1
                ' Checkbox cells always reflect the Acknowledge treatment, whatever service sits
                ' at that index. Their value is set only when the state has treatments.
                If TypeOf Me.Cells(CEL_SERV_FST_IDX + nIdx) Is DataGridViewCheckBoxCell Or _
                    TypeOf Me.Cells(CEL_SERV_FST_IDX + nIdx) Is CheckBoxCell Then
                    Me.Cells(CEL_SERV_FST_IDX + nIdx).ReadOnly = True
                    If Not Me._state.Treatments Is Nothing Then
                        If Not Me._state.Treatments.Item(eServiceType.Acknowledge) Is Nothing Then
                            Me.Cells(CEL_SERV_FST_IDX + nIdx).Value = True
                        Else
                            Me.Cells(CEL_SERV_FST_IDX + nIdx).Value = False
                        End If
                    End If

                Else
                    ' Combo cells start on their first item. The cell Tag must be a ComboBox of
                    ' ContactItem entries. The first entry whose Key equals the service
                    ' treatment's DestinationKey replaces that value with its text.
                    Me.Cells(CEL_SERV_FST_IDX + nIdx).Value = CType(Me.Cells(CEL_SERV_FST_IDX + nIdx), DataGridViewComboBoxCell).Items.Item(0)
                    If Not Me._state.Treatments Is Nothing Then
                        If Not Me._state.Treatments.Item(aServices(nIdx)) Is Nothing Then
                            For Each cItem As ContactItem In CType(Me.Cells(CEL_SERV_FST_IDX + nIdx).Tag, ComboBox).Items
                                If cItem.Key = Me._state.Treatments.Item(aServices(nIdx)).DestinationKey Then
                                    Me.Cells(CEL_SERV_FST_IDX + nIdx).Value = cItem.ToString
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

            Next

        End If
    End Sub

#End Region

#Region "Event Constant"

#End Region

#Region "Properties"
    Friend ReadOnly Property StateItem() As LogicEventState
        Get
            Return Me._state
        End Get
    End Property
#End Region


End Class
