' Wraps a DeviceCP as a list-view row. The one-argument form shows the complete name, with image
' 26 for field items and 14 otherwise; the other form shows the plain name and uses the caller's
' image.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types

Public Class CPListItem
  Inherits ListViewItem

  Private moCP As DeviceCP

  Public Sub New(ByVal oCP As DeviceCP)
    MyBase.New()

    moCP = oCP
    Me.Text = oCP.CompleteName

    If moCP.IsFieldItem Then
      Me.ImageIndex = 26
    Else
      Me.ImageIndex = 14
    End If
  End Sub

  Public Sub New(ByVal oCP As DeviceCP, ByVal imageIndex As Integer)
    MyBase.New()

    moCP = oCP

    Me.Text = oCP.Name
    Me.ImageIndex = imageIndex

  End Sub

  Public ReadOnly Property CP() As DeviceCP
    Get
      Return (moCP)
    End Get
  End Property

End Class
