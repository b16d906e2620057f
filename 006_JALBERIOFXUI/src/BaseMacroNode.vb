' Tree node for a macro object, labelled with the object's user name rather than its name, using
' image 23 and keeping the object for the MacroObj property.
Imports System.Windows.Forms
Imports JALBERIO.FX.Objects

Public Class BaseMacroNode
    Inherits TreeNode

    Private moMacroObj As JALBERIO.FX.Objects.MacroObject
    Public Sub New(ByVal oMacroObj As MacroObject)
        MyBase.New()

        MyBase.Text = oMacroObj.UserName
        MyBase.ImageIndex = 23
        MyBase.SelectedImageIndex = 23
        moMacroObj = oMacroObj

    End Sub

    Public ReadOnly Property MacroObj() As JALBERIO.FX.Objects.MacroObject
        Get
            Return moMacroObj
        End Get
    End Property

End Class
