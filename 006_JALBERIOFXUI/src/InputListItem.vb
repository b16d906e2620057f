Imports JALBERIO.FX.Objects

''' <summary>
''' List entry for an object input. It keeps the input so a selected entry can be mapped back
''' through Input.
''' </summary>
Public Class InputListItem
    Inherits Windows.Forms.ListViewItem
    '----------------------------------------------------------------
    '   Declare the local variables:
    '----------------------------------------------------------------
    Private moInput As Input

    '----------------------------------------------------------------
    '   Define the constructor:
    '----------------------------------------------------------------
    Public Sub New(ByVal input As Input)
        'set local var to parameters given
        moInput = input
        ' CompleteName here, but only Name in the constructor that takes imageIndex. Image 5
        ' matches SimulableListItem.
        Me.Text = input.CompleteName
        Me.ImageIndex = 5
    End Sub

    Public Sub New(ByVal input As Input, ByVal imageIndex As Integer)
        'set local var to parameters given
        moInput = input
        Me.Text = input.Name
        Me.ImageIndex = imageIndex
    End Sub

    '----------------------------------------------------------------
    '   Define the read-only properties:
    '----------------------------------------------------------------
    Public ReadOnly Property Input() As Input
        Get
            Return moInput
        End Get
    End Property

End Class
