''' <summary>
''' Dialog that lets the user pick one of three execution rates for a simulator dispatcher, mapping
''' display names to millisecond time slices through the two pGetRate overloads. On load the combo
''' box is filled and the dispatcher's current TimeSlice selects the matching name; each selection
''' change rewrites the description label, and OK writes the chosen slice back to the dispatcher.
''' </summary>
Public Class FrmRate

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

#Region " Declarations "

	''' <summary>
	''' Values are time slices in milliseconds, so a higher multiplier means a shorter slice, e.g.
	''' NORMAL_x10 is 50 against NORMAL's 500.
	''' </summary>
	Public Enum eRate As Short
		NORMAL = 500
		NORMAL_x10 = 50
		NORMAL_x100 = 5
	End Enum

	Private Const RATE_DESCRIPTION As String = "Objects are executed every ms"

	Private Const NORMAL_RATE_NAME As String = "NORMAL"
	Private Const NORMAL_X10_RATE_NAME As String = "NORMAL  x10"
	Private Const NORMAL_X100_RATE_NAME As String = "NORMAL  x100"

	Private moDispatcher As FXSimulatorEngine.Dispatcher

#End Region

#Region " Constructors "

	Public Sub New(ByVal dispatcher As FXSimulatorEngine.Dispatcher)
		Me.New()

		moDispatcher = dispatcher
	End Sub

#End Region

	Private Sub FrmRate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		'Fill combobox
		cmbRate.Items.Add(NORMAL_RATE_NAME)
		cmbRate.Items.Add(NORMAL_X10_RATE_NAME)
		cmbRate.Items.Add(NORMAL_X100_RATE_NAME)

		'Select actual rate
		cmbRate.SelectedItem = pGetRate(moDispatcher.TimeSlice)

		'Configure label
		lblDescription.Text = RATE_DESCRIPTION.Insert(Len(RATE_DESCRIPTION) - 2, CShort(pGetRate(cmbRate.SelectedItem.ToString)).ToString)

	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

		Me.Close()

	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

		' The selected name maps back to its enum, whose value becomes the slice, e.g. "NORMAL
		' x10" gives 50.
		moDispatcher.TimeSlice = Convert.ToInt32(pGetRate(cmbRate.SelectedItem.ToString))

		Me.DialogResult = DialogResult.OK

		Me.Close()
	End Sub

	Private Sub cmbRate_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRate.SelectedValueChanged
		lblDescription.Text = RATE_DESCRIPTION.Insert(Len(RATE_DESCRIPTION) - 2, CShort(pGetRate(cmbRate.SelectedItem.ToString)).ToString)

	End Sub

	''' <summary>
	''' Names match only on exact text, including the double space in the multiplied names.
	''' </summary>
	Private Function pGetRate(ByVal rate As String) As eRate

		Select Case rate
			Case NORMAL_RATE_NAME

				Return eRate.NORMAL
			Case NORMAL_X10_RATE_NAME

				Return eRate.NORMAL_x10
			Case NORMAL_X100_RATE_NAME

				Return eRate.NORMAL_x100
		End Select

	End Function

	Private Function pGetRate(ByVal rate As Integer) As String

		Select Case rate
			Case eRate.NORMAL, 0
				Return NORMAL_RATE_NAME
			Case eRate.NORMAL_x10
				Return NORMAL_X10_RATE_NAME
			Case eRate.NORMAL_x100
				Return NORMAL_X100_RATE_NAME
			Case Else
				Return Nothing
		End Select

	End Function

End Class
