' Wraps a NetworkCP in a tree node captioned with the CP's name, so a tree can show the CP and
' return the same object through NetCP when the node is picked. The icon is either the fixed image
' 14 or an index the caller chooses.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Profiles

Public Class FXNetCPnode
    Inherits Windows.Forms.TreeNode
    '----------------------------------------------------------------
    '   Local variables declaration:
    '----------------------------------------------------------------
    Private moNetCP As NetworkCP

    '----------------------------------------------------------------
    '   Defines the main constructor
    '----------------------------------------------------------------

    Public Sub New(ByVal oNetCP As NetworkCP)
        moNetCP = oNetCP
        MyBase.Text = oNetCP.Name
        ' Normal and selected image get the same index, so the icon does not change when the node
        ' is selected.
        Me.ImageIndex = 14
        Me.SelectedImageIndex = 14
    End Sub

    Public Sub New(ByVal oNetCP As NetworkCP, ByVal iImgIndex As Integer)
        moNetCP = oNetCP
        MyBase.Text = oNetCP.Name
        Me.ImageIndex = iImgIndex
        Me.SelectedImageIndex = iImgIndex
    End Sub

    '----------------------------------------------------------------
    '   Defines the properties:
    '----------------------------------------------------------------
    Public ReadOnly Property NetCP() As NetworkCP
        Get
            Return moNetCP
        End Get
    End Property

End Class
