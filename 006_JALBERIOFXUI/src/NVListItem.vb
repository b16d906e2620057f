' List-view row for a DeviceNV, showing its complete name. By default, inputs use 24 for field
' items and 12 otherwise, while outputs use 25 and 13. Any direction other than INPUT counts as
' output. The second constructor uses an explicit image instead.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Types

Public Class NVListItem
  Inherits ListViewItem

  Private moNV As DeviceNV

  Public Sub New(ByVal oNV As DeviceNV)
    MyBase.New()

    moNV = oNV
    Me.Text = oNV.CompleteName

    If moNV.Direction = eDirection.INPUT Then
      If moNV.IsFieldItem Then
        Me.ImageIndex = 24
      Else
        Me.ImageIndex = 12
      End If
    Else
      If moNV.IsFieldItem Then
        Me.ImageIndex = 25
      Else
        Me.ImageIndex = 13
      End If
    End If

  End Sub

  Public Sub New(ByVal oNV As DeviceNV, ByVal imageIndex As Integer)
    MyBase.New()

    moNV = oNV
    Me.Text = oNV.CompleteName

    Me.ImageIndex = imageIndex

  End Sub

  Public ReadOnly Property NV() As DeviceNV
    Get
      Return (moNV)
    End Get
  End Property

End Class
