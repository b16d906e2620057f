' Shows a modal open or save file dialog and keeps the chosen path in shared state for later
' reading. Launch builds the dialog, applies the title and filter, and returns True only when the
' user confirms; callers then read FileName. The path is shared by all calls.
Option Explicit On
Option Strict On

Friend Enum eFileDialogType As Integer
    eOpen = 0
    eSave = 1
End Enum

Friend Class ExpressFileDialog
    Private Shared _fileName As String

    Public Shared Function Launch(ByVal dialogType As eFileDialogType, ByVal title As String, ByVal filter As String) As Boolean
        Dim dialog As System.Windows.Forms.FileDialog = Nothing

        If dialogType = eFileDialogType.eOpen Then
            dialog = New System.Windows.Forms.OpenFileDialog()
        ElseIf dialogType = eFileDialogType.eSave Then
            dialog = New System.Windows.Forms.SaveFileDialog()
        End If

        Try
            With dialog
                .Title = title
                .Filter = filter
                .AddExtension = True
                .CheckPathExists = True

                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' Set only on OK, so a cancelled call leaves the path from an earlier
                    ' successful call in place.
                    _fileName = .FileName
                    Return True
                End If
            End With
        Finally
            ' Runs on both the early True return and the fall-through, so the dialog is released
            ' either way.
            If dialog IsNot Nothing Then dialog.Dispose()
        End Try

        Return False
    End Function

    Public Shared ReadOnly Property FileName() As String
        Get
            Return _fileName
        End Get
    End Property

End Class
