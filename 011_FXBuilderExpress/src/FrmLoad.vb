''' <summary>
''' Dialog that collects an application file path and a skin studio file path through file-open
''' browsers, and shows each chosen path as a tooltip on its box. OK stays disabled until both boxes
''' hold text, and callers read the choices through the two read-only properties.
''' </summary>
Public Class FrmLoad

    Private moToolTip As New System.Windows.Forms.ToolTip

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Private Sub FrmLoad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With moToolTip
            .AutoPopDelay = 5000
            .InitialDelay = 1000
            .ReshowDelay = 500
            .ShowAlways = True
        End With

        ' Sets the starting state of OK, which is disabled unless both boxes already hold text.
        _EnableOkButton()
    End Sub

    Private Sub btnApdFileSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApdFileSearch.Click
        ' The box changes only when the dialog reports success, so a cancel keeps the previous
        ' path.
        If ExpressFileDialog.Launch(eFileDialogType.eOpen, "Open a Fx-Builder application", "Open application file (*.apd)|*.apd") Then
            Me.txtApdFilePath.Text = ExpressFileDialog.FileName
            Me.moToolTip.SetToolTip(Me.txtApdFilePath, txtApdFilePath.Text)
            _EnableOkButton()
        End If
    End Sub

    Private Sub btnSkcFileSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSkcFileSearch.Click
        If ExpressFileDialog.Launch(eFileDialogType.eOpen, "Open a Skin studio file ", "Open skin studio file (*.skc)|*.skc") Then
            Me.txtSkcFilePath.Text = ExpressFileDialog.FileName
            Me.moToolTip.SetToolTip(Me.txtSkcFilePath, txtSkcFilePath.Text)
            _EnableOkButton()
        End If
    End Sub

    Private Sub _EnableOkButton()
        ' Only text length is checked, so whether the path exists is not tested here.
        Me.btnOK.Enabled = (Me.txtApdFilePath.TextLength > 0) AndAlso (Me.txtSkcFilePath.TextLength > 0)
    End Sub

    Public ReadOnly Property ApdFilePath() As String
        Get
            Return Me.txtApdFilePath.Text
        End Get
    End Property

    Public ReadOnly Property SkcFilePath() As String
        Get
            Return Me.txtSkcFilePath.Text
        End Get
    End Property

End Class
