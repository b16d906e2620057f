' Builds and maintains the tree branch for a native application object. Construction creates
' Inputs, Outputs and Attributes groups that hold only visible items, and attaches each group only
' when it is non-empty. Visible outputs flagged Internal go into a separate Internal values group
' that is kept in moIntOutsNode but not attached. ShowInternalOutputs and HideInternalOutputs
' insert and remove that held group, and ShowInvisibleItem and HideInvisibleItem add or strip the
' items whose IsVisible is false. Groups are found by caption through pGetNode, so any group that
' is not attached is skipped.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Enums
Imports JALBERIO.Common.Items

Public Class NativeObjNode
    Inherits BaseObjNode

#Region " ***  Declarations "

    Private Const INPUTs_NODE_NAME As String = "Inputs"
    Private Const OUTPUTs_NODE_NAME As String = "Outputs"
    Private Const INT_OUTs_NODE_NAME As String = "Internal values"
    Private Const ATTRIBUTEs_NODE_NAME As String = "Attributes"

    ''' <summary>
    ''' The Internal values group built in pCreateObj. It lives as long as the node, whether or not
    ''' it is attached, so it can be shown and hidden repeatedly.
    ''' </summary>
    Private moIntOutsNode As TreeNode
#End Region

#Region " ***  Constructors "

    Public Sub New(ByVal oNativeObject As NativeObject)
        MyBase.New(oNativeObject)

        pCreateObj(oNativeObject, Me)

    End Sub

#End Region

#Region " ***  Public Methods "

    Public Sub DrawConnection()
    End Sub

    Public Sub HideConnection()
    End Sub

#End Region

#Region " ***  Public Methods. Visibility "

    Public Sub ShowInvisibleItem()
        pShowInvisibleItem(NativeObject.Inputs, pGetNode(INPUTs_NODE_NAME), False)
        pShowInvisibleItem(NativeObject.Outputs, pGetNode(OUTPUTs_NODE_NAME), False)
        ' Internal outputs are handled only while the Internal values group is attached, because
        ' pGetNode searches only the attached children.
        pShowInvisibleItem(NativeObject.Outputs, pGetNode(INT_OUTs_NODE_NAME), True)
        pShowInvisibleItem(NativeObject.Attributes, pGetNode(ATTRIBUTEs_NODE_NAME), False)
    End Sub

    Public Sub HideInvisibleItem()
        ' Each group is cleaned against its own source collection; Outputs is passed twice because
        ' ordinary and internal outputs share that collection.
        pRemoveInvisibleItem(NativeObject.Inputs, pGetNode(INPUTs_NODE_NAME))
        pRemoveInvisibleItem(NativeObject.Outputs, pGetNode(OUTPUTs_NODE_NAME))
        pRemoveInvisibleItem(NativeObject.Outputs, pGetNode(INT_OUTs_NODE_NAME))
        pRemoveInvisibleItem(NativeObject.Attributes, pGetNode(ATTRIBUTEs_NODE_NAME))
    End Sub

    Public Sub HideInternalOutputs()
        Dim iCount As Integer

        ' An empty internal group is never shown, so there is nothing to remove.
        If moIntOutsNode.Nodes.Count = 0 Then Exit Sub

        For iCount = 0 To Nodes.Count - 1
            If Nodes(iCount).Text = INT_OUTs_NODE_NAME Then
                Nodes.RemoveAt(iCount)
                Exit Sub
            End If
        Next

    End Sub

    Public Sub ShowInternalOutputs()
        Dim iCount As Integer

        If moIntOutsNode.Nodes.Count = 0 Then Exit Sub

        For iCount = 0 To Nodes.Count - 1
            If Nodes(iCount).Text = OUTPUTs_NODE_NAME Then
                ' Inserting at the Outputs group's index places the internal group just before it.
                ' For example, children Inputs, Outputs, Attributes become Inputs, Internal
                ' values, Outputs, Attributes. If no Outputs group is attached, nothing is
                ' inserted.
                Nodes.Insert(iCount, moIntOutsNode)
                Exit Sub
            End If
        Next iCount

    End Sub

#End Region

#Region " ***  Private / Protected Functions *** "

    Private Sub pCreateObj(ByVal oNativeObject As NativeObject, ByVal oObjNode As TreeNode)
        Dim oInputsNode As New TreeNode(INPUTs_NODE_NAME, 1, 1)
        Dim oOutputsNode As New TreeNode(OUTPUTs_NODE_NAME, 2, 2)
        Dim oAttributesNode As New TreeNode(ATTRIBUTEs_NODE_NAME, 4, 4)
        Dim oAttributeNode As AttributeNode
        Dim oInputNode As InputNode
        Dim oOutputNode As OutputNode

        ' A new group is created on each build and filled below, but it is not attached here;
        ' ShowInternalOutputs attaches it on demand.
        moIntOutsNode = New TreeNode(INT_OUTs_NODE_NAME, 3, 3)

        If Not oNativeObject.Inputs Is Nothing Then
            For Each oInput As Input In oNativeObject.Inputs
                ' Items whose IsVisible is false are left out of the initial tree;
                ' ShowInvisibleItem can add them later.
                If oInput.IsVisible Then
                    oInputNode = New InputNode(oInput)
                    oInputsNode.Nodes.Add(oInputNode) 'add input node to its main node
                End If
            Next
        End If
        If oInputsNode.Nodes.Count <> 0 Then
            oObjNode.Nodes.Add(oInputsNode) 'add inputs note to the main node
        End If

        If Not oNativeObject.Outputs Is Nothing Then
            For Each oOutput As Output In oNativeObject.Outputs
                If oOutput.IsVisible Then
                    oOutputNode = New OutputNode(oOutput)

                    'try if this output node is a struct item
                    If TypeOf oOutput.Type Is JALBERIO.Common.Types.StructType Then
                        For Each oField As IFieldItem In DirectCast(oOutput, JALBERIO.Common.Items.StructItem).Fields
                            oOutputNode.Nodes.Add(pAddFieldNode(oField))
                        Next
                    End If

                    ' Struct field children are built before the split, so internal and ordinary
                    ' outputs get identical subtrees.
                    If oOutput.Internal Then
                        moIntOutsNode.Nodes.Add(oOutputNode) 'add output node to its main node
                    Else
                        oOutputsNode.Nodes.Add(oOutputNode)
                    End If
                End If
            Next
        End If
        If oOutputsNode.Nodes.Count <> 0 Then
            oObjNode.Nodes.Add(oOutputsNode) 'add outputs note to the main node
        End If

        If Not oNativeObject.Attributes Is Nothing Then
            For Each oAttribute As Attribute In oNativeObject.Attributes
                If oAttribute.IsVisible Then
                    oAttributeNode = New AttributeNode(oAttribute)

                    'try if this attribute node is a struct item
                    If TypeOf oAttribute.Type Is JALBERIO.Common.Types.StructType Then
                        For Each oField As IFieldItem In DirectCast(oAttribute, JALBERIO.Common.Items.StructItem).Fields
                            oAttributeNode.Nodes.Add(pAddFieldNode(oField))
                        Next
                    End If

                    oAttributesNode.Nodes.Add(oAttributeNode) 'add attribute node to its main node
                End If
            Next
        End If
        If oAttributesNode.Nodes.Count <> 0 Then
            oObjNode.Nodes.Add(oAttributesNode) 'add attributes note to the main node
        End If


    End Sub

    ''' <summary>
    ''' Recursively expands struct-typed fields so the subtree mirrors the struct nesting.
    ''' </summary>
    Private Function pAddFieldNode(ByVal field As IFieldItem) As FieldItemNode
        Dim oNewNode As New FieldItemNode(field)

        If TypeOf field.Type Is JALBERIO.Common.Types.StructType Then
            For Each oField As IFieldItem In DirectCast(field, JALBERIO.Common.Items.StructItem).Fields
                oNewNode.Nodes.Add(pAddFieldNode(oField))
            Next
        End If

        Return oNewNode
    End Function

    ''' <summary>
    ''' Removes the nodes of all items whose IsVisible is false from one group. Invisible items are
    ''' first gathered into an array grown one slot at a time with ReDim Preserve. The array stays
    ''' Nothing when none are found, and then the removal pass is skipped; a missing group is
    ''' skipped too.
    ''' </summary>
    Private Sub pRemoveInvisibleItem(ByVal objItems As CollectionBase, ByVal objItemsNode As TreeNode)
        Dim arrInvisible() As ObjectItem = Nothing
        Dim oItem As ObjectItem
        Dim i As Integer
        Dim iCount As Integer
        Dim iNode As Integer
        Dim oNode As TreeNode

        If Not objItems Is Nothing Then
            For Each oItem In objItems
                If Not (oItem.IsVisible) Then
                    ReDim Preserve arrInvisible(i)
                    arrInvisible(i) = oItem
                    i = i + 1
                End If
            Next
        End If

        If Not arrInvisible Is Nothing AndAlso Not objItemsNode Is Nothing Then
            For iCount = 0 To arrInvisible.Length - 1
                ' Children are scanned from last to first so that removing one does not shift
                ' indexes still to be visited. Every child must be a BaseItemNode or the
                ' DirectCast throws, and items are matched by reference.
                For iNode = objItemsNode.Nodes.Count - 1 To 0 Step -1
                    oNode = objItemsNode.Nodes(iNode)
                    If DirectCast(oNode, BaseItemNode).BaseItem Is arrInvisible(iCount) Then
                        objItemsNode.Nodes.Remove(oNode)
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts a node for each invisible item at the position given by the item's Index. Outputs
    ''' are inserted only when their Internal flag equals IsInternal, so one call fills the Outputs
    ''' group and another fills the Internal values group from the same collection.
    ''' </summary>
    Private Sub pShowInvisibleItem(ByVal objItems As CollectionBase, ByVal objItemsNode As TreeNode, ByVal IsInternal As Boolean)
        Dim oItem As ObjectItem

        If Not objItemsNode Is Nothing Then
            For Each oItem In objItems
                If Not oItem.IsVisible Then
                    If TypeOf oItem Is Input Then
                        objItemsNode.Nodes.Insert(oItem.Index, New InputNode(DirectCast(oItem, Input)))
                    ElseIf TypeOf oItem Is Output Then
                        If DirectCast(oItem, Output).Internal = IsInternal Then
                            objItemsNode.Nodes.Insert(oItem.Index, New OutputNode(CType(oItem, Output)))
                        End If
                    ElseIf TypeOf oItem Is Attribute Then
                        objItemsNode.Nodes.Insert(oItem.Index, New AttributeNode(CType(oItem, Attribute)))
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the first attached child whose caption equals name exactly, or Nothing when no such
    ''' group is attached, for example because it was empty at construction.
    ''' </summary>
    Private Function pGetNode(ByVal name As String) As TreeNode
        For Each oNode As TreeNode In Nodes
            If name = oNode.Text Then
                Return oNode
            End If
        Next
        Return Nothing
    End Function
#End Region

End Class
