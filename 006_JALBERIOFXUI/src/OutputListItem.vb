' List entry for an output that keeps the Output for the Output property. By default it shows the
' complete name; the second constructor shows the plain name with an icon the caller chooses.
Imports JALBERIO.FX.Objects

Public Class OutputListItem
    Inherits Windows.Forms.ListViewItem
    '----------------------------------------------------------------
    '   Declare the local variables:
    '----------------------------------------------------------------
    Private moOutput As Output

    '----------------------------------------------------------------
    '   Define the constructor:
    '----------------------------------------------------------------
    Public Sub New(ByVal oOutput As Output)
        'set local var to parameters given
        moOutput = oOutput
        Me.Text = oOutput.CompleteName

        ' Field-item outputs and plain outputs both receive image 6.
        If moOutput.IsFieldItem Then
            Me.ImageIndex = 6
        Else
            Me.ImageIndex = 6
        End If
    End Sub

    Public Sub New(ByVal oOutput As Output, ByVal imageIndex As Integer)
        'set local var to parameters given
        moOutput = oOutput
        ' This constructor uses Name rather than CompleteName, so its caption differs from the
        ' one-argument form.
        Me.Text = oOutput.Name
        Me.ImageIndex = imageIndex
    End Sub

    '----------------------------------------------------------------
    '   Define the read-only properties:
    '----------------------------------------------------------------
    Public ReadOnly Property Output() As Output
        Get
            Return moOutput
        End Get
    End Property

End Class
