Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Events

''' <summary>
''' Modal editor for one grid cell's TriggerCondition. Condition stays Nothing unless OK was
''' clicked.
''' </summary>
Public Class frmCondition

#Region " Fields "

    Private _cmbPoint As New ImageComboBox
    Private _cmbStates As New ImageComboBox
    Private _triggerType() As String
    Private _newCondition As TriggerCondition

#End Region

#Region " Methods "

    Public Sub New(ByVal netProfile As NetworkProfile, ByVal cell As DataGridViewCell)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _ConfigureForm(netProfile, cell)
    End Sub

    Private Sub _ConfigureForm(ByVal netProfile As NetworkProfile, _
                               ByVal cell As DataGridViewCell)
        Dim conditionName As String = Nothing

        Me.Controls.Add(_cmbPoint)
        Me.Controls.Add(_cmbStates)

        _cmbPoint.Location = New Point(6, 23)
        _cmbStates.Location = New Point(266, 23)

        ' The handler is attached before any point is selected, so selecting a point later fills
        ' the states list first.
        AddHandler _cmbPoint.SelectedIndexChanged, AddressOf _cmbPoint_SelectedIndexChanged

        'Now set the title of the form to Edit plus the condition name
        Select Case cell.ColumnIndex
            ' Column 6 holds the start condition and column 7 the stop condition. Any other column
            ' leaves the title as just "Edit ".
            Case 6
                conditionName = "Start condition"
            Case 7
                conditionName = "Stop condition"
        End Select
        Me.Text = "Edit " & conditionName

        _LoadCondition(netProfile)
        ' cell.Tag must be a TriggerCondition or Nothing, because DirectCast throws on any other
        ' type.
        _SetInitialValues(DirectCast(cell.Tag, TriggerCondition))
        _EnableUI()
    End Sub

    Private Sub _LoadCondition(ByVal netProfile As NetworkProfile)
        _LoadItems(netProfile.NVs)
        _LoadItems(netProfile.CPs)

        ' The array index is cast to and from eTriggerConditionType, so entries must stay in the
        ' enum's numeric order.
        _triggerType = New String() {EnumStringConverter.EnumToString(eTriggerConditionType.Different), _
                                     EnumStringConverter.EnumToString(eTriggerConditionType.Equal)}
        cmbTriggerTypes.Items.AddRange(_triggerType)
    End Sub

    ''' <summary>
    ''' Only enumerated points are offered. Structs are walked recursively so that enum fields at
    ''' any depth appear, and other types are skipped.
    ''' </summary>
    Private Sub _LoadItems(ByVal coll As System.Collections.CollectionBase)
        For Each item As BaseItem In coll
            If (TypeOf item.Type Is StructType) Then
                _LoadFieldItems(DirectCast(item, StructItem).Fields)
            ElseIf (TypeOf item.Type Is EnumType) Then
                _cmbPoint.Items.Add(New ImageComboBoxItem(item, TrendsPlugInResManager.GetBaseItemIcon(item)))
            End If
        Next
    End Sub

    Private Sub _LoadFieldItems(ByVal fields As IFieldItems)
        For Each field As BaseItem In fields
            If (TypeOf field.Type Is StructType) Then
                _LoadFieldItems(DirectCast(field, StructItem).Fields)
            ElseIf (TypeOf field.Type Is EnumType) Then
                _cmbPoint.Items.Add(New ImageComboBoxItem(field, TrendsPlugInResManager.GetBaseItemIcon(field)))
            End If
        Next
    End Sub

    Private Sub _LoadItemStates(ByVal item As BaseItem)
        _cmbStates.Items.Clear()

        ' The type override wins when present, so it must also be an EnumType. The type needs at
        ' least one state for index 0 to be valid.
        Dim states As IStates = CType(_GetType(item), EnumType).States
        Dim itemState As State
        For Each itemState In states
            _cmbStates.Items.Add(New ImageComboBoxItem(itemState, TrendsPlugInResManager.GetIcon("State")))
        Next
        _cmbStates.SelectedIndex = 0
    End Sub

    Private Sub _SetInitialValues(ByVal initialCondition As TriggerCondition)
        If Not initialCondition Is Nothing Then
            ' Setting the point raises SelectedIndexChanged, which reloads the states, so the
            ' state lookup below searches the new list.
            _cmbPoint.SelectedItem = initialCondition.LinkedItem
            cmbTriggerTypes.SelectedItem = _triggerType(CInt(initialCondition.TriggerConditionType))
            _cmbStates.SelectedItem = CType(_GetType(initialCondition.LinkedItem), EnumType).States.GetStateByValue(initialCondition.ValueAsByte)
        Else
            ' A profile with no enumerated points leaves every list empty. The guards avoid
            ' setting an index there.
            If (_cmbPoint.Items.Count > 0) Then
                _cmbPoint.SelectedIndex = 0
            End If
            If (cmbTriggerTypes.Items.Count > 0) Then
                cmbTriggerTypes.SelectedIndex = 0
            End If
            If (_cmbStates.Items.Count > 0) Then
                _cmbStates.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every item passed here must be an Item, because DirectCast throws otherwise.
    ''' </summary>
    Private Function _GetType(ByVal item As BaseItem) As Type
        If Not DirectCast(item, Item).TypeOverride Is Nothing Then
            Return CType(DirectCast(item, Item).TypeOverride, Type)
        End If
        Return item.Type
    End Function

    Private Sub _EnableUI()
        If _cmbPoint.SelectedIndex = -1 Then
            _cmbPoint.Enabled = False
        End If

        If cmbTriggerTypes.SelectedIndex = -1 Then
            cmbTriggerTypes.Enabled = False
        End If

        If _cmbStates.SelectedIndex = -1 Then
            _cmbStates.Enabled = False
        End If

        If (Not _cmbPoint.Enabled) AndAlso cmbTriggerTypes.Enabled Then
            btnOK.Enabled = False
        End If
    End Sub

#End Region

#Region " Properties "

    Friend ReadOnly Property Condition() As TriggerCondition
        Get
            Return _newCondition
        End Get
    End Property

#End Region

#Region " Event Handlers "

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim item As BaseItem
        item = CType(_cmbPoint.SelectedItem, ImageComboBoxItem).BaseItem

        Dim triggerType As eTriggerConditionType
        triggerType = CType(cmbTriggerTypes.SelectedIndex, eTriggerConditionType)

        ' The state is looked up by the selected entry's display text.
        Dim states As State = CType(_GetType(item), EnumType).States.GetStateByName(_cmbStates.SelectedItem.ToString())
        ' The state value must fit in a Byte.
        Dim value As Byte = CType(states.Value, Byte)

        _newCondition = New TriggerCondition(item.Key, triggerType, value)
        _newCondition.LinkedItem = item

        Me.Close()
    End Sub

    Private Sub _cmbPoint_SelectedIndexChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs)
        If (TypeOf _cmbPoint.SelectedItem Is ImageComboBoxItem) Then
            _LoadItemStates(DirectCast(_cmbPoint.SelectedItem, ImageComboBoxItem).BaseItem)
        Else
            _LoadItemStates(DirectCast(_cmbPoint.SelectedItem, BaseItem))
        End If
    End Sub

#End Region

End Class
