Partial Class FrmLoad
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnSkcFileSearch As System.Windows.Forms.Button
    Friend WithEvents btnApdFileSearch As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSkcDesc As System.Windows.Forms.Label
    Friend WithEvents lblApdDesc As System.Windows.Forms.Label
    Friend WithEvents txtApdFilePath As System.Windows.Forms.TextBox
    Friend WithEvents txtSkcFilePath As System.Windows.Forms.TextBox
    Friend WithEvents pnlContainer As DevComponents.DotNetBar.PanelEx

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLoad))
        Me.pnlContainer = New DevComponents.DotNetBar.PanelEx
        Me.txtSkcFilePath = New System.Windows.Forms.TextBox
        Me.txtApdFilePath = New System.Windows.Forms.TextBox
        Me.lblSkcDesc = New System.Windows.Forms.Label
        Me.lblApdDesc = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSkcFileSearch = New System.Windows.Forms.Button
        Me.btnApdFileSearch = New System.Windows.Forms.Button
        Me.pnlContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContainer
        '
        Me.pnlContainer.CanvasColor = System.Drawing.SystemColors.Control
        Me.pnlContainer.Controls.Add(Me.txtSkcFilePath)
        Me.pnlContainer.Controls.Add(Me.txtApdFilePath)
        Me.pnlContainer.Controls.Add(Me.lblSkcDesc)
        Me.pnlContainer.Controls.Add(Me.lblApdDesc)
        Me.pnlContainer.Controls.Add(Me.btnOK)
        Me.pnlContainer.Controls.Add(Me.btnCancel)
        Me.pnlContainer.Controls.Add(Me.btnSkcFileSearch)
        Me.pnlContainer.Controls.Add(Me.btnApdFileSearch)
        Me.pnlContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlContainer.Name = "pnlContainer"
        Me.pnlContainer.Size = New System.Drawing.Size(475, 156)
        Me.pnlContainer.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.pnlContainer.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.pnlContainer.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.pnlContainer.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile
        Me.pnlContainer.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.pnlContainer.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.pnlContainer.Style.GradientAngle = 90
        Me.pnlContainer.TabIndex = 0
        '
        'txtSkcFilePath
        '
        Me.txtSkcFilePath.BackColor = System.Drawing.SystemColors.Window
        Me.txtSkcFilePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSkcFilePath.Location = New System.Drawing.Point(13, 78)
        Me.txtSkcFilePath.Name = "txtSkcFilePath"
        Me.txtSkcFilePath.ReadOnly = True
        Me.txtSkcFilePath.Size = New System.Drawing.Size(396, 20)
        Me.txtSkcFilePath.TabIndex = 0
        Me.txtSkcFilePath.TabStop = False
        '
        'txtApdFilePath
        '
        Me.txtApdFilePath.BackColor = System.Drawing.SystemColors.Window
        Me.txtApdFilePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtApdFilePath.Location = New System.Drawing.Point(13, 30)
        Me.txtApdFilePath.Name = "txtApdFilePath"
        Me.txtApdFilePath.ReadOnly = True
        Me.txtApdFilePath.Size = New System.Drawing.Size(396, 20)
        Me.txtApdFilePath.TabIndex = 0
        Me.txtApdFilePath.TabStop = False
        '
        'lblSkcDesc
        '
        Me.lblSkcDesc.AutoSize = True
        Me.lblSkcDesc.Location = New System.Drawing.Point(10, 61)
        Me.lblSkcDesc.Name = "lblSkcDesc"
        Me.lblSkcDesc.Size = New System.Drawing.Size(104, 13)
        Me.lblSkcDesc.TabIndex = 5
        Me.lblSkcDesc.Text = "Skin file path (*.skc):"
        '
        'lblApdDesc
        '
        Me.lblApdDesc.AutoSize = True
        Me.lblApdDesc.Location = New System.Drawing.Point(11, 13)
        Me.lblApdDesc.Name = "lblApdDesc"
        Me.lblApdDesc.Size = New System.Drawing.Size(136, 13)
        Me.lblApdDesc.TabIndex = 4
        Me.lblApdDesc.Text = "Application file path (*.apd):"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(335, 122)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(62, 25)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(403, 122)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(62, 25)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSkcFileSearch
        '
        Me.btnSkcFileSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSkcFileSearch.Location = New System.Drawing.Point(415, 77)
        Me.btnSkcFileSearch.Name = "btnSkcFileSearch"
        Me.btnSkcFileSearch.Size = New System.Drawing.Size(49, 22)
        Me.btnSkcFileSearch.TabIndex = 1
        Me.btnSkcFileSearch.Text = "..."
        Me.btnSkcFileSearch.UseVisualStyleBackColor = True
        '
        'btnApdFileSearch
        '
        Me.btnApdFileSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApdFileSearch.Location = New System.Drawing.Point(415, 29)
        Me.btnApdFileSearch.Name = "btnApdFileSearch"
        Me.btnApdFileSearch.Size = New System.Drawing.Size(49, 22)
        Me.btnApdFileSearch.TabIndex = 0
        Me.btnApdFileSearch.Text = "..."
        Me.btnApdFileSearch.UseVisualStyleBackColor = True
        '
        'FrmLoad
        '
        Me.ClientSize = New System.Drawing.Size(475, 156)
        Me.Controls.Add(Me.pnlContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmLoad"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Load an application"
        Me.pnlContainer.ResumeLayout(False)
        Me.pnlContainer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
