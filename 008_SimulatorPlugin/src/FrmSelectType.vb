''' <summary>
''' Dialog that changes the data type of a simulable item, either a device item or an AI port,
''' depending on which constructor runs and the type of item passed. Load fills the combo box with
''' the item's compatible types, SNVT_-prefixed type ids for a device item or signal type ids for a
''' port, preselecting the port's current type or else the first entry. OK applies the choice: a
''' device item gets a type built by the type builder, with fields rebuilt for struct types and its
''' value reset, while a port gets the named signal type, is flagged as externally set and reset to
''' default.
''' </summary>
Public Class FrmSelectType

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

#Region " Declarations "

	Private Const VAR_TYPE_PREFIX As String = "SNVT_"
	Private Const SIGNAL_TYPE_PREFIX As String = ""

	Private moTypeBuilder As JALBERIO.FX.Types.TypeBuilderEx
	Private moSignalTypes As JALBERIO.Common.Types.Signals.SignalTypes
	Private moDeviceItem As JALBERIO.FX.Profiles.DeviceItem
	Private moAIPort As JALBERIO.FX.Applications.Ports.AIPort

#End Region

#Region " Constructors "

	Public Sub New(ByVal simItem As JALBERIO.FX.ISimulableItem, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
		Me.New()

		If TypeOf simItem Is JALBERIO.FX.Profiles.DeviceItem Then
			moTypeBuilder = typeBuilder
			moDeviceItem = simItem
		End If

	End Sub

	Public Sub New(ByVal simItem As JALBERIO.FX.ISimulableItem, ByVal signalTypes As JALBERIO.Common.Types.Signals.SignalTypes)
		Me.New()

		If TypeOf simItem Is JALBERIO.FX.Applications.Ports.AIPort Then
			moSignalTypes = signalTypes
			moAIPort = simItem
		Else
			MsgBox("FrmSelectType_New: item not known")
		End If
	End Sub

#End Region

	Private Sub FrmSelectType_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim bSetSelected As Boolean = False
		Dim sCompatibleTypes As String
		Dim sName As String
		Dim oCompatibleType As JALBERIO.Common.Types.ITypeInfo
		Dim nCount As Integer
		Dim sSignalType As String

		If moDeviceItem IsNot Nothing Then
			'FILL COMBOBOX WITH COMPATIBLE TYPES
			If moDeviceItem.CompatibleList IsNot Nothing Then
				sCompatibleTypes = moDeviceItem.CompatibleList.ToString
			End If
			sName = moDeviceItem.Name
			For Each oCompatibleType In moDeviceItem.CompatibleList
				cmbTypes.Items.Add(VAR_TYPE_PREFIX & oCompatibleType.Id)
			Next
		Else
			sName = moAIPort.Name
			For nCount = 0 To moAIPort.CompList.Count - 1
				sSignalType = moAIPort.CompList(nCount).ID
				cmbTypes.Items.Add(sSignalType)
				If sSignalType = moAIPort.SignalType.ID Then
					' The index equals nCount because items are added in list order to a combo box
					' that starts empty.
					cmbTypes.SelectedIndex = nCount
					bSetSelected = True
				End If
			Next
		End If
		lblName.Text = sName
		If Not bSetSelected AndAlso cmbTypes.Items.Count > 0 Then
			cmbTypes.SelectedIndex = 0
		End If

	End Sub

	Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

		Dim oNuType As JALBERIO.Common.Types.Type
		Dim sTypeName As String

		If moDeviceItem IsNot Nothing Then
			' Strips the prefix by keeping the rightmost Len - 5 characters, e.g. "SNVT_temp"
			' becomes "temp" before building.
			sTypeName = Strings.Right(cmbTypes.Text, Len(cmbTypes.Text) - Len(VAR_TYPE_PREFIX))
			oNuType = moTypeBuilder.Build(sTypeName)
			moDeviceItem.Type = oNuType
			If TypeOf oNuType Is JALBERIO.Common.Types.StructType Then
				moDeviceItem.ResetFields(CType(oNuType, JALBERIO.Common.Types.StructType).Fields)
				CType(moDeviceItem, JALBERIO.Common.Items.StructItem).Key = CType(moDeviceItem, JALBERIO.Common.Items.StructItem).Key
			End If
			' Device NVs whose type has an invalid value start at that invalid value; every other
			' device item starts at its default.
			If TypeOf moDeviceItem Is JALBERIO.FX.Profiles.DeviceNV AndAlso oNuType.HasInvalid Then
				CType(moDeviceItem, JALBERIO.Common.Items.StructItem).ResetToInvalid()
			Else
				CType(moDeviceItem, JALBERIO.Common.Items.StructItem).ResetToDefault()
			End If
		Else
			moAIPort.SignalType = moSignalTypes(cmbTypes.Text)
			moAIPort.IsTypeExternallySet = True
			moAIPort.ResetToDefault()

		End If
		Me.DialogResult = DialogResult.OK

	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

		Me.Close()

	End Sub

End Class
