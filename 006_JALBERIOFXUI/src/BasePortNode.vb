' Tree node holding a port as Object; RefreshIcon reads its Type late-bound and sets image 19 only
' for kFBlock.
Imports System.Windows.Forms

Public MustInherit Class BasePortNode
    Inherits TreeNode


    Private moBasePort As Object

    Public Sub New(ByVal basePort As Object)

        moBasePort = basePort

    End Sub

    Public Sub RefreshIcon()
        If Me.moBasePort.Type = ePortType.kFBlock Then
            Me.ImageIndex = 19
            Me.SelectedImageIndex = 19
        End If
    End Sub
End Class
