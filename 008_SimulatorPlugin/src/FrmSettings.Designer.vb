Partial Class FrmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tbSettings As System.Windows.Forms.TabControl
    Friend WithEvents tbLogData As System.Windows.Forms.TabPage
    Friend WithEvents chkAutoSave As System.Windows.Forms.CheckBox
    Friend WithEvents txtTimeFrame As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeFrame As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents boxLogFile As System.Windows.Forms.GroupBox
    Friend WithEvents txtDirectory As System.Windows.Forms.TextBox
    Friend WithEvents lblDirectory As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSettings))
        Me.tbSettings = New System.Windows.Forms.TabControl
        Me.tbLogData = New System.Windows.Forms.TabPage
        Me.boxLogFile = New System.Windows.Forms.GroupBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.lblFileName = New System.Windows.Forms.Label
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.lblDirectory = New System.Windows.Forms.Label
        Me.txtDirectory = New System.Windows.Forms.TextBox
        Me.lblTimeFrame = New System.Windows.Forms.Label
        Me.txtTimeFrame = New System.Windows.Forms.TextBox
        Me.chkAutoSave = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.tbSettings.SuspendLayout()
        Me.tbLogData.SuspendLayout()
        Me.boxLogFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbSettings
        '
        Me.tbSettings.Controls.Add(Me.tbLogData)
        Me.tbSettings.Location = New System.Drawing.Point(6, 6)
        Me.tbSettings.Name = "tbSettings"
        Me.tbSettings.SelectedIndex = 0
        Me.tbSettings.Size = New System.Drawing.Size(347, 240)
        Me.tbSettings.TabIndex = 0
        '
        'tbLogData
        '
        Me.tbLogData.Controls.Add(Me.boxLogFile)
        Me.tbLogData.Controls.Add(Me.lblTimeFrame)
        Me.tbLogData.Controls.Add(Me.txtTimeFrame)
        Me.tbLogData.Controls.Add(Me.chkAutoSave)
        Me.tbLogData.Location = New System.Drawing.Point(4, 22)
        Me.tbLogData.Name = "tbLogData"
        Me.tbLogData.Size = New System.Drawing.Size(339, 214)
        Me.tbLogData.TabIndex = 0
        Me.tbLogData.Text = "Log data"
        '
        'boxLogFile
        '
        Me.boxLogFile.Controls.Add(Me.btnBrowse)
        Me.boxLogFile.Controls.Add(Me.lblFileName)
        Me.boxLogFile.Controls.Add(Me.txtFileName)
        Me.boxLogFile.Controls.Add(Me.lblDirectory)
        Me.boxLogFile.Controls.Add(Me.txtDirectory)
        Me.boxLogFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.boxLogFile.Location = New System.Drawing.Point(8, 86)
        Me.boxLogFile.Name = "boxLogFile"
        Me.boxLogFile.Size = New System.Drawing.Size(328, 120)
        Me.boxLogFile.TabIndex = 7
        Me.boxLogFile.TabStop = False
        Me.boxLogFile.Text = "Logged File"
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(280, 88)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(32, 20)
        Me.btnBrowse.TabIndex = 9
        Me.btnBrowse.Text = "..."
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(8, 24)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(38, 13)
        Me.lblFileName.TabIndex = 8
        Me.lblFileName.Text = "Name:"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(8, 40)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(304, 20)
        Me.txtFileName.TabIndex = 7
        '
        'lblDirectory
        '
        Me.lblDirectory.AutoSize = True
        Me.lblDirectory.Location = New System.Drawing.Point(8, 72)
        Me.lblDirectory.Name = "lblDirectory"
        Me.lblDirectory.Size = New System.Drawing.Size(51, 13)
        Me.lblDirectory.TabIndex = 6
        Me.lblDirectory.Text = "Location:"
        '
        'txtDirectory
        '
        Me.txtDirectory.Location = New System.Drawing.Point(8, 88)
        Me.txtDirectory.Name = "txtDirectory"
        Me.txtDirectory.Size = New System.Drawing.Size(256, 20)
        Me.txtDirectory.TabIndex = 2
        '
        'lblTimeFrame
        '
        Me.lblTimeFrame.AutoSize = True
        Me.lblTimeFrame.Location = New System.Drawing.Point(8, 38)
        Me.lblTimeFrame.Name = "lblTimeFrame"
        Me.lblTimeFrame.Size = New System.Drawing.Size(115, 13)
        Me.lblTimeFrame.TabIndex = 6
        Me.lblTimeFrame.Text = "Number of time frames:"
        '
        'txtTimeFrame
        '
        Me.txtTimeFrame.Location = New System.Drawing.Point(8, 54)
        Me.txtTimeFrame.Name = "txtTimeFrame"
        Me.txtTimeFrame.Size = New System.Drawing.Size(144, 20)
        Me.txtTimeFrame.TabIndex = 3
        '
        'chkAutoSave
        '
        Me.chkAutoSave.Checked = True
        Me.chkAutoSave.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoSave.Location = New System.Drawing.Point(8, 8)
        Me.chkAutoSave.Name = "chkAutoSave"
        Me.chkAutoSave.Size = New System.Drawing.Size(272, 24)
        Me.chkAutoSave.TabIndex = 0
        Me.chkAutoSave.Text = "Automatic save"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(278, 252)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(193, 252)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&OK"
        '
        'FrmSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(359, 280)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.tbSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.tbSettings.ResumeLayout(False)
        Me.tbLogData.ResumeLayout(False)
        Me.tbLogData.PerformLayout()
        Me.boxLogFile.ResumeLayout(False)
        Me.boxLogFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
