' Tree node for a native object, labelled with its name. Each construction appends the object's
' icon to the shared image list and uses the last index, so with 40 images already in the list the
' node gets image 40.
Imports JALBERIO.FX.Objects
Imports System.Windows.Forms

Public Class BaseObjNode
    Inherits TreeNode
    Private moNativeObject As NativeObject

    Public Sub New(ByVal oNativeObject As NativeObject)
        MyBase.New()
        MyBase.Text = oNativeObject.Name

        UIManager.ImageList().Images.Add(oNativeObject.ObjIcon)

        MyBase.ImageIndex = UIManager.ImageList().Images.Count - 1
        MyBase.SelectedImageIndex = UIManager.ImageList().Images.Count - 1

        moNativeObject = oNativeObject

    End Sub

    Friend Sub SetUserName(ByVal userName As String)
        Me.Text = userName
    End Sub

    Public ReadOnly Property NativeObject() As JALBERIO.FX.Objects.NativeObject
        Get
            Return moNativeObject
        End Get
    End Property
End Class
