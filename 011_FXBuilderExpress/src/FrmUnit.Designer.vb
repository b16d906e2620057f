Option Strict On 
Option Explicit On 

Partial Public Class FrmUnit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdMetric As System.Windows.Forms.RadioButton
    Friend WithEvents rdUS As System.Windows.Forms.RadioButton
    Friend WithEvents lblInfo As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.rdMetric = New System.Windows.Forms.RadioButton
        Me.rdUS = New System.Windows.Forms.RadioButton
        Me.lblInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(64, 72)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(148, 72)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'rdMetric
        '
        Me.rdMetric.Location = New System.Drawing.Point(16, 16)
        Me.rdMetric.Name = "rdMetric"
        Me.rdMetric.Size = New System.Drawing.Size(208, 16)
        Me.rdMetric.TabIndex = 3
        Me.rdMetric.Text = "Metric"
        '
        'rdUS
        '
        Me.rdUS.Location = New System.Drawing.Point(16, 40)
        Me.rdUS.Name = "rdUS"
        Me.rdUS.Size = New System.Drawing.Size(208, 16)
        Me.rdUS.TabIndex = 4
        Me.rdUS.Text = "US"
        '
        'lblInfo
        '
        Me.lblInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInfo.Location = New System.Drawing.Point(3, 104)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(228, 56)
        Me.lblInfo.TabIndex = 5
        '
        'FrmUnit
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(234, 164)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.rdUS)
        Me.Controls.Add(Me.rdMetric)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmUnit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Choose Unit of measure"
        Me.ResumeLayout(False)

    End Sub

End Class
