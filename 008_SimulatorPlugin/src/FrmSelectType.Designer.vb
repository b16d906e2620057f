Partial Class FrmSelectType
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

	Friend WithEvents btnOk As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents cmbTypes As System.Windows.Forms.ComboBox
	Friend WithEvents lblName As System.Windows.Forms.Label

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.cmbTypes = New System.Windows.Forms.ComboBox
		Me.lblName = New System.Windows.Forms.Label
		Me.btnOk = New System.Windows.Forms.Button
		Me.btnCancel = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'cmbTypes
		'
		Me.cmbTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbTypes.Location = New System.Drawing.Point(8, 32)
		Me.cmbTypes.Name = "cmbTypes"
		Me.cmbTypes.Size = New System.Drawing.Size(192, 21)
		Me.cmbTypes.TabIndex = 0
		'
		'lblName
		'
		Me.lblName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblName.Location = New System.Drawing.Point(8, 8)
		Me.lblName.Name = "lblName"
		Me.lblName.Size = New System.Drawing.Size(192, 24)
		Me.lblName.TabIndex = 1
		Me.lblName.Text = "Label1"
		Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'btnOk
		'
		Me.btnOk.Location = New System.Drawing.Point(48, 64)
		Me.btnOk.Name = "btnOk"
		Me.btnOk.Size = New System.Drawing.Size(72, 24)
		Me.btnOk.TabIndex = 2
		Me.btnOk.Text = "OK"
		'
		'btnCancel
		'
		Me.btnCancel.Location = New System.Drawing.Point(128, 64)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(72, 24)
		Me.btnCancel.TabIndex = 3
		Me.btnCancel.Text = "Cancel"
		'
		'FrmSelectType
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(208, 96)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOk)
		Me.Controls.Add(Me.lblName)
		Me.Controls.Add(Me.cmbTypes)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "FrmSelectType"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Select type"
		Me.ResumeLayout(False)

	End Sub

End Class
