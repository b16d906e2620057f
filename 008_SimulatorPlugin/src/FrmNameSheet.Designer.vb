Partial Class FrmNameSheet
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents txtSheetName As System.Windows.Forms.TextBox
	Friend WithEvents lblSheetName As System.Windows.Forms.Label

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.txtSheetName = New System.Windows.Forms.TextBox
		Me.btnOK = New System.Windows.Forms.Button
		Me.btnCancel = New System.Windows.Forms.Button
		Me.lblSheetName = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'txtSheetName
		'
		Me.txtSheetName.Location = New System.Drawing.Point(8, 32)
		Me.txtSheetName.MaxLength = 50
		Me.txtSheetName.Name = "txtSheetName"
		Me.txtSheetName.Size = New System.Drawing.Size(210, 20)
		Me.txtSheetName.TabIndex = 0
		Me.txtSheetName.Text = ""
		'
		'btnOK
		'
		Me.btnOK.Location = New System.Drawing.Point(64, 64)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.TabIndex = 1
		Me.btnOK.Text = "OK"
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(144, 64)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.TabIndex = 2
		Me.btnCancel.Text = "Cancel"
		'
		'lblSheetName
		'
		Me.lblSheetName.Location = New System.Drawing.Point(8, 16)
		Me.lblSheetName.Name = "lblSheetName"
		Me.lblSheetName.Size = New System.Drawing.Size(208, 16)
		Me.lblSheetName.TabIndex = 3
		Me.lblSheetName.Text = "Insert sheet name:"
		'
		'FrmNameSheet
		'
		Me.AcceptButton = Me.btnOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(232, 94)
		Me.Controls.Add(Me.lblSheetName)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.txtSheetName)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmNameSheet"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Sheet"
		Me.ResumeLayout(False)

	End Sub

End Class
