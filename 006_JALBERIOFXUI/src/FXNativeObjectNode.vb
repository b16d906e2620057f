Option Strict Off
Option Explicit On

Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Objects
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Common

''' <summary>
''' Class that wraps the corresponding
''' class in the Objects package in order
''' to display it in the tree view in the Navigator.
''' </summary>
Public Class FXNativeObjectNode
	Inherits System.Windows.Forms.TreeNode

	Private Const INPUTs_NODE_NAME As String = "Inputs"
	Private Const OUTPUTs_NODE_NAME As String = "Outputs"
	Private Const INT_OUTs_NODE_NAME As String = "Internal values"
	Private Const ATTRIBUTEs_NODE_NAME As String = "Attributes"

	Private moNativeObject As Objects.NativeObject
	Private moIntOutsNode As System.Windows.Forms.TreeNode

	Sub New(ByVal oNativeObject As Objects.NativeObject)
		' Reads Name before anything else, so a Nothing object throws here.
		Me.Text = oNativeObject.Name
		moNativeObject = oNativeObject

		' Builds the folders and assigns moIntOutsNode. Hide and ShowInternalOutputs rely on that
		' field.
		pCreateObj(oNativeObject, Me)

		If oNativeObject.ObjIcon IsNot Nothing Then
			' Each node with an icon appends it to the shared image list and points at the last
			' index. For example, a list of 12 images gives index 12. Nodes without an icon keep
			' the default index.
			UIManager.ImageList.Images.Add(oNativeObject.ObjIcon)
			Me.ImageIndex = UIManager.ImageList.Images.Count - 1
			Me.SelectedImageIndex = UIManager.ImageList.Images.Count - 1
		End If
	End Sub

	''' <remarks>         *M:Object ; Property([Get],Public)</remarks>
	''' <MetaDataID>{77c71feb-ca3d-4ea3-b95a-7c3528a921c3}</MetaDataID>
	Public ReadOnly Property NativeObject() As Objects.NativeObject
		Get
			Return moNativeObject
		End Get
	End Property

    ''' <MetaDataID>{6762e259-8b93-44d7-9a11-02ac9f9a6fa8}</MetaDataID>
    Private Sub pCreateObj(ByVal oNativeObject As Objects.NativeObject, ByVal oObjNode As System.Windows.Forms.TreeNode)
        'node for inputs
        Dim oInputsNode As New System.Windows.Forms.TreeNode(INPUTs_NODE_NAME, 1, 1)
        Dim oInputNode As FXInputNode

        'node for outputs
        Dim oOutputsNode As New System.Windows.Forms.TreeNode(OUTPUTs_NODE_NAME, 2, 2)
        Dim oOutputNode As FXOutputNode

        'node for internal values
        moIntOutsNode = New System.Windows.Forms.TreeNode(INT_OUTs_NODE_NAME, 3, 3)

        'node for attributes
        Dim oAttributesNode As New System.Windows.Forms.TreeNode(ATTRIBUTEs_NODE_NAME, 4, 4)
        Dim oAttributeNode As FXAttributeNode

        'node for fields
        Dim oFieldNode As FXFieldNode

        ' A Nothing collection means the object has no inputs.
        If oNativeObject.Inputs IsNot Nothing Then	'Object with no input (ex: OADD4 object)
            '													*R:pCreateObj ; Read Class[JALBERIO.FX.Objects.NativeObject] ; Property Inputs[Inputs] ; Cardinality 1 ; Input
            For Each oInput As Input In oNativeObject.Inputs
                '														*R:pCreateObj ; Read Class[Objects.Input] ; Property IsVisible ; Boolean
                If oInput.IsVisible = True Then
                    '															*C:pCreateObj ; Create FXInputNode ; Class
                    oInputNode = New FXInputNode(oInput)
                    '															*C:pCreateObj ; Call Method Add(JALBERIO.FX.UI.FXInputNode) ; Function
                    oInputsNode.Nodes.Add(oInputNode)
                End If
            Next
        End If

        ' Empty folders are left out, so pGetNode may later return Nothing for them.
        If oInputsNode.Nodes.Count <> 0 Then
            '													*C:pCreateObj ; Call Method Add(System.Windows.Forms.TreeNode) ; Function
            oObjNode.Nodes.Add(oInputsNode)
        End If

        If oNativeObject.Outputs IsNot Nothing Then	'Object with no output (ex: OADD4 object)
            '													*R:pCreateObj ; Read Class[Objects.NativeObject] ; Property Outputs[Objects.Outputs] ; Cardinality 1 ; Variable
            For Each oOutput As Output In oNativeObject.Outputs
                '														*R:pCreateObj ; Read Class[Objects.Output] ; Property IsVisible ; Boolean
                If oOutput.IsVisible = True Then
                    '															*C:pCreateObj ; Create FXOutputNode ; Class
                    oOutputNode = New FXOutputNode(oOutput)

                    '																*R:pCreateObj ; Read Class[Objects.StructItem] ; Property Fields[Items.Fields] ; Cardinality 1 ; Output
                    If Not oOutput.Fields Is Nothing Then	'Object with no field in a struct
                        ' Fields are enumerated as Output. Only one level of fields is shown.
                        For Each oField As Output In oOutput.Fields
                            '															*C:pCreateObj ; Create FXFieldNode ; Class
                            oFieldNode = New FXFieldNode(oField)
                            '																*C:pCreateObj ; Call Method Add(FXFieldNode) ; Function
                            oOutputNode.Nodes.Add(oFieldNode)
                        Next
                    End If

                    ' moIntOutsNode is never attached here, so internal values stay hidden until
                    ' ShowInternalOutputs inserts the folder.
                    If oOutput.Internal Then
                        moIntOutsNode.Nodes.Add(oOutputNode)
                    Else
                        oOutputsNode.Nodes.Add(oOutputNode)
                    End If
                End If
            Next
        End If

        ' An object whose visible outputs are all internal gets no Outputs folder.
        If oOutputsNode.Nodes.Count <> 0 Then	 'Object with no output (ex: NO_OP object)
            '														*C:pCreateObj ; Call Method Add(System.Windows.Forms.TreeNode) ; Function
            oObjNode.Nodes.Add(oOutputsNode)
        End If

        If oNativeObject.Attributes IsNot Nothing Then		'Object without attribute
            '													*R:pCreateObj ; Read Class[Objects.NativeObject] ; Property Attributes[Objects.Attributes] ; Cardinality 1 ; Variable
            For Each oAttribute As Attribute In oNativeObject.Attributes
                '														*R:pCreateObj ; Read Class[Objects.Attribute] ; Property IsVisible ; Boolean
                If oAttribute.IsVisible = True Then
                    '															*C:pCreateObj ; Create FXAttributeNode ; Class
                    oAttributeNode = New FXAttributeNode(oAttribute)

                    '																*R:pCreateObj ; Read Class[Items.StructItem] ; Property Fields[Items.Fields] ; Cardinality 1 ; Attribute
                    If Not oAttribute.Fields Is Nothing Then	'Object with no field in a struct
                        ' Attribute fields are enumerated as Attribute, one level deep.
                        For Each oField As Attribute In oAttribute.Fields
                            '															*C:pCreateObj ; Create FXFieldNode ; Class
                            oFieldNode = New FXFieldNode(oField)
                            '																*C:pCreateObj ; Call Method Add(FXFieldNode) ; Function
                            oAttributeNode.Nodes.Add(oFieldNode)
                        Next
                    End If

                    '															*C:pCreateObj ; Call Method Add(FXAttributeNode) ; Function
                    oAttributesNode.Nodes.Add(oAttributeNode)
                End If
            Next
        End If

        If oAttributesNode.Nodes.Count <> 0 Then		'Object with no attribute
            '													*C:pCreateObj ; Call Method Add(System.Windows.Forms.TreeNode) ; Function
            oObjNode.Nodes.Add(oAttributesNode)
        End If
    End Sub

    Friend Sub SetUserName(ByVal userName As String)
        Me.Text = userName
    End Sub

	''' <remarks>         *M:HideInternalOutputs ; Sub</remarks>
	''' <MetaDataID>{3af92f31-5edd-481a-954c-3f1ec1677eb9}</MetaDataID>
	Public Sub HideInternalOutputs()
		' Exit For is required because removal shortens Nodes while the loop bound stays fixed.
		If moIntOutsNode.Nodes.Count <> 0 Then
			For intCounter As Integer = 0 To Nodes.Count - 1
				'										*C:HideInternalOutputs ; Call Method RemoveAt(integer) ; Function
				If Nodes.Item(intCounter).Text = INT_OUTs_NODE_NAME Then
					Nodes.RemoveAt(intCounter)
					Exit For
				End If
			Next
		End If
	End Sub

    ''' <remarks>         *M:ShowInternalOutputs ; Sub</remarks>
    ''' <MetaDataID>{9238e818-430a-4a49-9be4-8430fed225c6}</MetaDataID>
    Public Sub ShowInternalOutputs()
        If moIntOutsNode.Nodes.Count <> 0 Then
            For intCounter As Integer = 0 To Nodes.Count - 1
                '										*C:ShowInternalOutputs ; Call Method Insert(integer,System.Windows.Forms.TreeNode) ; Function
                If Nodes.Item(intCounter).Text = OUTPUTs_NODE_NAME Then
                    ' The internal folder is placed just before Outputs. Without an Outputs folder
                    ' it is not inserted. Exit For stops the loop from finding Outputs again after
                    ' the shift.
                    Nodes.Insert(intCounter, moIntOutsNode)
                    Exit For
                End If
            Next
        End If
    End Sub

	''' <summary>
	''' Initialise the node by showing the item of the FxObject 
	''' that are visible.
	''' </summary>
	''' <MetaDataID>{eaf2ef53-a071-499c-989a-50fa2479c1f9}</MetaDataID>
	Public Sub ShowInvisibleItem()
		' Only folders already in the tree receive nodes. A missing folder is skipped.
		pShowInvisibleItem(moNativeObject.Inputs, pGetNode(INPUTs_NODE_NAME), False)
		pShowInvisibleItem(moNativeObject.Outputs, pGetNode(OUTPUTs_NODE_NAME), False)
		' Outputs are passed twice. The flag sends each output to the folder matching its Internal
		' value.
		pShowInvisibleItem(moNativeObject.Outputs, pGetNode(INT_OUTs_NODE_NAME), True)
		pShowInvisibleItem(moNativeObject.Attributes, pGetNode(ATTRIBUTEs_NODE_NAME), False)
	End Sub

	''' <summary>
	''' Hide the input, outputs, internal value, and attributes of the FxObject
	''' that are not visible.
	''' </summary>
	''' <MetaDataID>{c372fda1-a0b5-4ff4-9e78-8cdeb320cbbb}</MetaDataID>
	Public Sub HideInvisibleItem()
		pRemoveInvisibleItem(moNativeObject.Inputs, pGetNode(INPUTs_NODE_NAME))
		pRemoveInvisibleItem(moNativeObject.Outputs, pGetNode(OUTPUTs_NODE_NAME))
		' Nodes are matched by reference, so each output is removed only from the folder that
		' holds it.
		pRemoveInvisibleItem(moNativeObject.Outputs, pGetNode(INT_OUTs_NODE_NAME))
		pRemoveInvisibleItem(moNativeObject.Attributes, pGetNode(ATTRIBUTEs_NODE_NAME))
	End Sub

	''' <summary>
	''' Get node of the Object tree node.
	''' </summary>
	''' <param name="name">Name of the node to retrieve.</param>
	''' <returns>Node found, or null if not found.</returns>
	''' <remarks>
	''' Object tree nodes are simple (with Input, Output, and Attribute folders at the first level).
	''' </remarks>
	''' <MetaDataID>{a9ff7c05-7ab2-47ef-9a9f-5cee27fb1a2a}</MetaDataID>
	Private Function pGetNode(ByVal name As String) As System.Windows.Forms.TreeNode
		For Each node As System.Windows.Forms.TreeNode In Me.Nodes
			If name = node.Text Then
				Return node
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Remover an invisible item from the tree node.
	''' </summary>
	''' <param name="objItems">ObjectItem collection belonging to the tree node.</param>
	''' <param name="objItemsNode">Tree node containing the object item.</param>
	''' <MetaDataID>{c3424d42-7b7f-4920-bc0b-e0bfcd7c5f48}</MetaDataID>
	Private Sub pRemoveInvisibleItem(ByVal objItems As Object, ByVal objItemsNode As System.Windows.Forms.TreeNode)
		Dim intCounter As Integer
		' Stays Nothing when every item is visible, which skips the removal step.
		Dim arrInvisibleItem() As ObjectItem = Nothing
		If Not objItems Is Nothing Then
			For Each oObjItem As ObjectItem In objItems
				If oObjItem.IsVisible = False Then
					' The array grows by one element for each invisible item.
					ReDim Preserve arrInvisibleItem(intCounter)
					arrInvisibleItem(intCounter) = oObjItem
					intCounter += 1
				End If
			Next
		End If

		If arrInvisibleItem IsNot Nothing AndAlso objItemsNode IsNot Nothing Then
            For i As Integer = 0 To arrInvisibleItem.Length - 1
                For Each node As System.Windows.Forms.TreeNode In New System.Collections.ArrayList(objItemsNode.Nodes)
                    ' The child is cast according to the collection's type, so every child in the
                    ' folder must be that node kind.
                    If TypeOf (objItems) Is JALBERIO.FX.Objects.Inputs AndAlso DirectCast(node, FXInputNode).Input Is arrInvisibleItem(i) Then
                        objItemsNode.Nodes.Remove(node)
                    ElseIf TypeOf (objItems) Is JALBERIO.FX.Objects.Outputs AndAlso DirectCast(node, FXOutputNode).Output Is arrInvisibleItem(i) Then
                        objItemsNode.Nodes.Remove(node)
                    ElseIf TypeOf (objItems) Is JALBERIO.FX.Objects.Attributes AndAlso DirectCast(node, FXAttributeNode).Attribute Is arrInvisibleItem(i) Then
                        objItemsNode.Nodes.Remove(node)
                    End If
                Next
            Next
        End If
    End Sub

	''' <summary>
	''' Desc:	Add an invisible item to the tree node.
	''' </summary>
	''' <param name="objItems">ObjectItem collection belonging to the tree node.</param>
	''' <param name="objItemsNode">Tree node containing the object item.</param>
	''' <MetaDataID>{ea26aaf2-01cb-4e41-9fd9-f7fe584ef034}</MetaDataID>
	Private Sub pShowInvisibleItem(ByVal objItems As Object, ByVal objItemsNode As System.Windows.Forms.TreeNode, ByVal IsInternal As Boolean)
		If objItemsNode IsNot Nothing Then
			For Each oObjItem As ObjectItem In objItems
				If oObjItem.IsVisible = False Then
					If TypeOf (oObjItem) Is Input Then
						' The node is inserted at the item's Index among the folder's children.
						objItemsNode.Nodes.Insert(oObjItem.Index, New FXInputNode(DirectCast(oObjItem, Input)))
					ElseIf TypeOf (oObjItem) Is Output Then
						' Only outputs whose Internal flag matches the target folder are added.
						If DirectCast(oObjItem, Output).Internal = IsInternal Then
							objItemsNode.Nodes.Insert(oObjItem.Index, New FXOutputNode(DirectCast(oObjItem, Output)))
						End If
					ElseIf TypeOf (oObjItem) Is Attribute Then
						objItemsNode.Nodes.Insert(oObjItem.Index, New FXAttributeNode(DirectCast(oObjItem, Attribute)))
					End If
				End If
			Next
		End If
	End Sub

End Class
