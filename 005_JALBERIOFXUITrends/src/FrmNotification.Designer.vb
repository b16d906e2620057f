<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmNotification
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblNotNameTag = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblNotName = New System.Windows.Forms.Label()
        Me.gboxNotMsg = New System.Windows.Forms.GroupBox()
        Me.txtMessage = New System.Windows.Forms.RichTextBox()
        Me.gboxNotCntc = New System.Windows.Forms.GroupBox()
        Me.dgvContacts = New System.Windows.Forms.DataGridView()
        Me.cbcEnable = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tbcContact = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbcAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gboxNotMsg.SuspendLayout()
        Me.gboxNotCntc.SuspendLayout()
        CType(Me.dgvContacts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblNotNameTag
        '
        Me.lblNotNameTag.AutoSize = True
        Me.lblNotNameTag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotNameTag.Location = New System.Drawing.Point(11, 10)
        Me.lblNotNameTag.Name = "lblNotNameTag"
        Me.lblNotNameTag.Size = New System.Drawing.Size(110, 13)
        Me.lblNotNameTag.TabIndex = 4
        Me.lblNotNameTag.Text = "Notification name:"
        Me.lblNotNameTag.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(165, 311)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(93, 26)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(264, 311)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 26)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblNotName
        '
        Me.lblNotName.AutoSize = True
        Me.lblNotName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotName.Location = New System.Drawing.Point(121, 10)
        Me.lblNotName.Name = "lblNotName"
        Me.lblNotName.Size = New System.Drawing.Size(39, 13)
        Me.lblNotName.TabIndex = 12
        Me.lblNotName.Tag = ""
        Me.lblNotName.Text = "Name"
        Me.lblNotName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gboxNotMsg
        '
        Me.gboxNotMsg.Controls.Add(Me.txtMessage)
        Me.gboxNotMsg.Location = New System.Drawing.Point(5, 34)
        Me.gboxNotMsg.Name = "gboxNotMsg"
        Me.gboxNotMsg.Size = New System.Drawing.Size(352, 105)
        Me.gboxNotMsg.TabIndex = 13
        Me.gboxNotMsg.TabStop = False
        Me.gboxNotMsg.Text = "Notification message"
        '
        'txtMessage
        '
        Me.txtMessage.DetectUrls = False
        Me.txtMessage.Location = New System.Drawing.Point(7, 19)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ShortcutsEnabled = False
        Me.txtMessage.Size = New System.Drawing.Size(338, 80)
        Me.txtMessage.TabIndex = 0
        Me.txtMessage.Text = ""
        '
        'gboxNotCntc
        '
        Me.gboxNotCntc.Controls.Add(Me.dgvContacts)
        Me.gboxNotCntc.Location = New System.Drawing.Point(6, 145)
        Me.gboxNotCntc.Name = "gboxNotCntc"
        Me.gboxNotCntc.Size = New System.Drawing.Size(351, 160)
        Me.gboxNotCntc.TabIndex = 14
        Me.gboxNotCntc.TabStop = False
        Me.gboxNotCntc.Text = "Notification Contacts"
        '
        'dgvContacts
        '
        Me.dgvContacts.AllowUserToAddRows = False
        Me.dgvContacts.AllowUserToDeleteRows = False
        Me.dgvContacts.AllowUserToResizeColumns = False
        Me.dgvContacts.AllowUserToResizeRows = False
        Me.dgvContacts.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvContacts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvContacts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvContacts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cbcEnable, Me.tbcContact, Me.tbcAddress})
        Me.dgvContacts.Location = New System.Drawing.Point(6, 19)
        Me.dgvContacts.Name = "dgvContacts"
        Me.dgvContacts.RowHeadersVisible = False
        Me.dgvContacts.RowTemplate.Height = 16
        Me.dgvContacts.Size = New System.Drawing.Size(338, 135)
        Me.dgvContacts.TabIndex = 1
        '
        'cbcEnable
        '
        Me.cbcEnable.HeaderText = ""
        Me.cbcEnable.Name = "cbcEnable"
        Me.cbcEnable.ReadOnly = True
        Me.cbcEnable.Width = 25
        '
        'tbcContact
        '
        Me.tbcContact.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.tbcContact.HeaderText = "Contact"
        Me.tbcContact.Name = "tbcContact"
        Me.tbcContact.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.tbcContact.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.tbcContact.Width = 155
        '
        'tbcAddress
        '
        Me.tbcAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.tbcAddress.HeaderText = "Address"
        Me.tbcAddress.Name = "tbcAddress"
        Me.tbcAddress.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.tbcAddress.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.tbcAddress.Width = 155
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.HeaderText = ""
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Width = 25
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn1.HeaderText = "Contact"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 150
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn2.HeaderText = "Address"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Width = 150
        '
        'FrmNotification
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 341)
        Me.Controls.Add(Me.gboxNotCntc)
        Me.Controls.Add(Me.gboxNotMsg)
        Me.Controls.Add(Me.lblNotName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblNotNameTag)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmNotification"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Notification  "
        Me.gboxNotMsg.ResumeLayout(False)
        Me.gboxNotCntc.ResumeLayout(False)
        CType(Me.dgvContacts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNotNameTag As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblNotName As System.Windows.Forms.Label
    Friend WithEvents DataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents gboxNotMsg As System.Windows.Forms.GroupBox
    Friend WithEvents gboxNotCntc As System.Windows.Forms.GroupBox
    Friend WithEvents dgvContacts As System.Windows.Forms.DataGridView
    Friend WithEvents cbcEnable As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents tbcContact As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tbcAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtMessage As System.Windows.Forms.RichTextBox
End Class
