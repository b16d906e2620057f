Imports JALBERIO.FX.UI

Partial Public Class FrmMain

    ''' <summary>
    ''' The application item a tree node stands for: the item of a profile or object item node, the
    ''' port or extended point of a hardware node, the field of a field node, the object of an object
    ''' node; Nothing for group nodes.
    ''' </summary>
    Private Function pRetrieveItem(ByVal node As TreeNode) As Object
        If TypeOf node Is BaseItemNode Then
            Return CType(node, BaseItemNode).BaseItem
        ElseIf TypeOf node Is HWPortNode Then
            Return CType(node, HWPortNode).HWPort
        ElseIf TypeOf node Is xpPointNode Then
            Return CType(node, xpPointNode).XPPoint
        ElseIf TypeOf node Is FieldItemNode Then
            Return CType(node, FieldItemNode).IFieldItem
        ElseIf TypeOf node Is BaseObjNode Then
            Return CType(node, BaseObjNode).NativeObject
        ElseIf TypeOf node Is BaseMacroNode Then
            Return CType(node, BaseMacroNode).MacroObj
        End If
        Return Nothing
    End Function

End Class
