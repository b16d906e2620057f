''' <summary>
''' Dialog that asks for a sheet name, titled for adding a new sheet or renaming one, with the
''' caller's default prefilled and read back through NewName after OK. Typing is limited to letters,
''' digits, underscore and backspace, and Enter also confirms with OK.
''' </summary>
Public Class FrmNameSheet

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

#Region " Constructors "

	Public Sub New(ByVal defaultName As String, ByVal newSheet As Boolean)
		Me.New()

		txtSheetName.Text = defaultName
		pConfigFrm(newSheet)

	End Sub

#End Region

#Region " Properties "

	Public ReadOnly Property NewName() As String
		Get
			Return txtSheetName.Text
		End Get
	End Property

#End Region

	Private Sub txtSheetName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSheetName.KeyPress
		If Char.IsLetterOrDigit(e.KeyChar) Or e.KeyChar = Chr(System.Windows.Forms.Keys.Back) Or e.KeyChar = "_"c Then
		Else
			e.Handled = True
		End If
	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Me.DialogResult = DialogResult.OK

	End Sub

	Private Sub txtSheetName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSheetName.KeyUp
		' The length converts implicitly to Boolean, so any nonzero length enables OK and an empty
		' box disables it after each key release.
		btnOK.Enabled = txtSheetName.Text.Length
		If e.KeyCode = System.Windows.Forms.Keys.Enter Then
			Me.DialogResult = DialogResult.OK
		End If
	End Sub

	Private Sub pConfigFrm(ByVal newSheet As Boolean)
		If newSheet Then
			Text = "Add new sheet"
		Else
			Text = "Rename sheet"
		End If
	End Sub

End Class
