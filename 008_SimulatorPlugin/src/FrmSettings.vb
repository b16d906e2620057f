' Edits, in a dialog, the SavingSettings object given to the constructor, writing straight into
' that object. Load copies its values into the controls. OK validates first, then copies all four
' values back and closes. Cancel closes and leaves the object untouched. The auto-save check box
' decides which other controls can be edited.
Imports System.IO
Imports JALBERIO.FX.Objects

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class FrmSettings
    Dim moSettings As SavingSettings

    Public Sub New()
        ' Call designer function to set  up the form
        InitializeComponent()
    End Sub

    Public Sub New(ByVal oSettings As SavingSettings)
        Me.New()
        moSettings = oSettings
    End Sub

    Private Sub FrmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtDirectory.Text = moSettings.DirPath
        txtFileName.Text = moSettings.FileName
        txtTimeFrame.Text = moSettings.TimeFrames
        chkAutoSave.Checked = moSettings.SaveEnabled
        ' Setting Checked in code does not raise Click, so the enabled states are set here once
        ' for the loaded value.
        EnableAll()
    End Sub

    Private Sub EnableAll()
        txtTimeFrame.Enabled = chkAutoSave.Checked
        txtFileName.Enabled = chkAutoSave.Checked
        txtDirectory.Enabled = chkAutoSave.Checked
        btnBrowse.Enabled = chkAutoSave.Checked
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Time frames that are no number leave every setting as it was and the dialog open.
        If Not IsNumeric(txtTimeFrame.Text) Then
            MessageBox.Show("The time frames must be a number!", "No time frames")
            Return
        End If
        ' So does a folder that doesn't exist while saving is on.
        If chkAutoSave.Checked AndAlso Not Directory.Exists(txtDirectory.Text) Then
            MessageBox.Show("The folder path selected doesn't exist!", "No folder path")
            Return
        End If
        ' Folder, file name and time frames are written back even when saving is turned off.
        moSettings.SaveEnabled = chkAutoSave.Checked
        moSettings.DirPath = txtDirectory.Text
        moSettings.FileName = txtFileName.Text
        ' Text is converted to the integer field.
        moSettings.TimeFrames = txtTimeFrame.Text
        Me.Close()
    End Sub

    ''' <summary>
    ''' A CheckBox flips Checked before raising Click, so EnableAll sees the new state.
    ''' </summary>
    Private Sub chkAutoSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSave.Click
        EnableAll()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim oFolderDialog As New FolderBrowserDialog
        With oFolderDialog
            .Description = "Choose a folder where save the Log File"
            ' Browsing starts at the computer root, and the text box changes only when the user
            ' confirms with OK.
            .RootFolder = Environment.SpecialFolder.MyComputer
            .ShowNewFolderButton = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                txtDirectory.Text = .SelectedPath
            End If
        End With
    End Sub
End Class
