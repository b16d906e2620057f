' Tree node that carries a NetworkNV, shows its name and returns the same object through NetNV. By
' default the icon shows the variable's direction: 12 for outputs and 13 for everything else. The
' second constructor applies an index the caller supplies instead.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Types

Public Class FXNetNVnode
    Inherits Windows.Forms.TreeNode
    '----------------------------------------------------------------
    '   Local variables declaration:
    '----------------------------------------------------------------
    Private moNetNV As NetworkNV

    '----------------------------------------------------------------
    '   Defines the main constructor
    '----------------------------------------------------------------

    Public Sub New(ByVal oNetNV As NetworkNV)
        moNetNV = oNetNV
        MyBase.Text = oNetNV.Name
        ' Any direction other than Output, Input included, falls through to image 13.
        If oNetNV.Direction = eDirection.Output Then
            Me.ImageIndex = 12
            Me.SelectedImageIndex = 12
        Else
            Me.ImageIndex = 13
            Me.SelectedImageIndex = 13
        End If
    End Sub

    Public Sub New(ByVal oNetNV As NetworkNV, ByVal iImgIndex As Integer)
        moNetNV = oNetNV
        MyBase.Text = oNetNV.Name

        ' Only Output and Input apply the supplied index; any other direction leaves both image
        ' indexes at their TreeNode defaults.
        If oNetNV.Direction = eDirection.Output Then
            Me.ImageIndex = iImgIndex
            Me.SelectedImageIndex = iImgIndex
        ElseIf oNetNV.Direction = eDirection.Input Then
            Me.ImageIndex = iImgIndex
            Me.SelectedImageIndex = iImgIndex
        End If

    End Sub

    '----------------------------------------------------------------
    '   Defines the properties:
    '----------------------------------------------------------------
    Public ReadOnly Property NetNV() As NetworkNV
        Get
            Return moNetNV
        End Get
    End Property

End Class
