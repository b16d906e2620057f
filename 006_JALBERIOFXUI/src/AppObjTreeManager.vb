' Turns an AppObject into a root node of a shared TreeView. The abstract base keeps the TreeView
' given at construction. Each subclass's ShowObject wraps the object in its own node kind, native
' or macro, appends it to the tree's root nodes and returns that same TreeView. Nothing is
' cleared, so each call adds another root.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Objects
Imports System.Windows.Forms

Public MustInherit Class AppObjTreeManager
    Protected moTree As TreeView

    Public Sub New(ByVal tv As TreeView)
        moTree = tv
    End Sub

    Public MustOverride Function ShowObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As TreeView

End Class

Public Class NativeObjTreeManager
    Inherits JALBERIO.FX.UI.AppObjTreeManager

    Public Sub New(ByVal tv As System.Windows.Forms.TreeView)
        MyBase.New(tv)

    End Sub

    Public Overrides Function ShowObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As System.Windows.Forms.TreeView
        moTree.Nodes.Add(New FXNativeObjectNode(appObj))
        Return moTree
    End Function

End Class


Public Class MacroObjTreeManager
    Inherits JALBERIO.FX.UI.AppObjTreeManager

    Public Sub New(ByVal tv As System.Windows.Forms.TreeView)
        MyBase.New(tv)

    End Sub

    Public Overrides Function ShowObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As System.Windows.Forms.TreeView
        moTree.Nodes.Add(New FXMacroNode(appObj))
        Return moTree
    End Function

End Class
