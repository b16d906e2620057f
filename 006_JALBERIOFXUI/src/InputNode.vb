' Tree node wrapping an Input. The default constructor shows mandatory inputs with image 37 and
' other inputs with 5, using the same image when selected. The second constructor uses the
' caller's image for both states.
Imports JALBERIO.FX.Objects

Public Class InputNode
  Inherits BaseItemNode

  Private moInput As Input

  Public Sub New(ByVal input As Input)
    MyBase.New(input)

    Me.Text = input.Name

    If input.Mandatory Then
      Me.ImageIndex = 37
    Else
      Me.ImageIndex = 5
    End If

    Me.SelectedImageIndex = Me.ImageIndex

    moInput = input
  End Sub

  Public Sub New(ByVal input As Input, ByVal imageIndex As Integer)
    MyBase.New(input)

    Me.Text = input.Name

    Me.ImageIndex = imageIndex
    Me.SelectedImageIndex = imageIndex

    moInput = input
  End Sub

  Public ReadOnly Property Input() As Input
    Get
      Return (moInput)
    End Get
  End Property

End Class
