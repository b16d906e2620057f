Option Explicit On
Option Strict On

Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Objects

''' <summary>
''' Class that wraps a network in order to
''' enable its display in the navigator tree.
''' </summary>
Public Class NetworkProfileNode
    Inherits System.Windows.Forms.TreeNode

#Region "Node names"

    ''' <summary>
    ''' With no profile the node shows only this text and gets no folders, so pGetNode later returns
    ''' Nothing and both DrawConnection and DisableNotTrendableItem do nothing.
    ''' </summary>
    Private Const NULL_NETWORK_PROFILE As String = "(No network profile)"
    Private Const NET_NVIs_NODE_NAME As String = "Volatile Inputs"
    Private Const NET_NVOs_NODE_NAME As String = "Volatile Outputs"
    Private Const NET_CPs_NODE_NAME As String = "Permanent Inputs"

#End Region

    ''' <summary>
    ''' Stays Nothing for the placeholder node.
    ''' </summary>
    Private moNetworkProfile As NetworkProfile

    Public Sub New(ByVal networkProfile As NetworkProfile)
        If networkProfile IsNot Nothing Then
            moNetworkProfile = networkProfile
            Me.Text = networkProfile.Name
            pCreateNetworkProfile(networkProfile, Me)
        Else
            Me.Text = NULL_NETWORK_PROFILE
        End If

        'Node image
        Me.ImageIndex = 0
        ' Both the placeholder and a real profile use image 0.
        Me.SelectedImageIndex = 0
    End Sub

    ''' <summary>
    ''' The NetworkProfile attribute of which this node is a wrapper.
    ''' </summary>
    ''' <MetaDataID>{00be18ff-8d7f-46e4-bd6c-9009c4d4760f}</MetaDataID>
    Public ReadOnly Property NetworkProfile() As NetworkProfile
        Get
            Return moNetworkProfile
        End Get
    End Property

	''' <summary>
	''' Description of off sheets connection.
	''' It is used to draw the connections between Volatile inputs, 
	''' Volatile outputs, Permanent inputs and connected Objects.
	''' </summary>
	''' <MetaDataID>{935b2ec6-6bcb-4ae0-aaa7-d58e3dd5484a}</MetaDataID>
	Public Sub DrawConnection()
		Dim oConnectionItem As IConnectionItem
		Dim oSource As ISource
		Dim oTarget As ITarget
		' Folders are found by their Text, so these constants also act as lookup keys and must
		' match the names used in pCreateNetworkProfile.
		Dim oNVIsNode As System.Windows.Forms.TreeNode = pGetNode(NET_NVIs_NODE_NAME)
		If oNVIsNode IsNot Nothing Then
			' The typed loop needs every child of the folder to be an FXNetNVnode, which
			' pCreateNetworkProfile guarantees.
			For Each oFXNetNVNode As FXNetNVnode In oNVIsNode.Nodes
				If oFXNetNVNode.NetNV.Connected Then
					oConnectionItem = oFXNetNVNode.NetNV
					' Volatile and permanent inputs act as sources, so the nodes they feed are
					' connected.
					oSource = DirectCast(oConnectionItem, ISource)
					FXTreeConnectionManager.ConnectTargets(oSource, oFXNetNVNode)
				End If
			Next
		End If

		' The variable is reused for the outputs folder.
		oNVIsNode = pGetNode(NET_NVOs_NODE_NAME)
		If oNVIsNode IsNot Nothing Then
			For Each oFXNetNVNode As FXNetNVnode In oNVIsNode.Nodes
				If oFXNetNVNode.NetNV.Connected Then
					oTarget = oFXNetNVNode.NetNV
					' Volatile outputs act as targets, so their source is connected instead.
					FXTreeConnectionManager.ConnectSource(oTarget, oFXNetNVNode)
				End If
			Next
		End If

		oNVIsNode = pGetNode(NET_CPs_NODE_NAME)
		If oNVIsNode IsNot Nothing Then
			For Each oFXNetCPNode As FXNetCPnode In oNVIsNode.Nodes
				If oFXNetCPNode.NetCP.Connected Then
					oConnectionItem = oFXNetCPNode.NetCP
					oSource = DirectCast(oConnectionItem, ISource)
					FXTreeConnectionManager.ConnectTargets(oSource, oFXNetCPNode)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Disable node for Item not connected (i.e Trendable).
	''' Also disable Fields that are not trendable.
	''' </summary>
	''' <MetaDataID>{8e67f6cf-a20a-4acc-a4f0-534ef6f0b88c}</MetaDataID>
	Public Sub DisableNotTrendableItem()
		Dim oNVIsNode As System.Windows.Forms.TreeNode = pGetNode(NET_NVIs_NODE_NAME)
		If oNVIsNode IsNot Nothing Then
            For Each oFXNetNVNode As FXNetNVnode In oNVIsNode.Nodes
                ' An unconnected item is greyed together with all its nested fields. A connected
                ' struct greys only its own node and leaves its fields as they are. A connected
                ' scalar stays unchanged.
                If Not oFXNetNVNode.NetNV.Connected Then
                    'Item not connected
                    oFXNetNVNode.ForeColor = Drawing.Color.LightGray
                    'For a StructItem, also disable good connected field node
                    If TypeOf (oFXNetNVNode.NetNV.Type) Is StructType Then
                        pDisableNotTrendableFields(oFXNetNVNode)
                    End If
                    'Item connected
                Else
                    'For a StructItem, also disable not connected field node
                    If TypeOf (oFXNetNVNode.NetNV.Type) Is StructType Then
                        ' Colours are only ever set to grey in this method, never restored.
                        oFXNetNVNode.ForeColor = Drawing.Color.LightGray
                    End If
                End If
            Next
        End If

		' The same rule applies to volatile outputs.
		oNVIsNode = pGetNode(NET_NVOs_NODE_NAME)
		If oNVIsNode IsNot Nothing Then
			For Each oFXNetNVNode As FXNetNVnode In oNVIsNode.Nodes
				If Not oFXNetNVNode.NetNV.Connected Then
					'Item not connected
					oFXNetNVNode.ForeColor = Drawing.Color.LightGray
					'For a StructItem, also disable good connected field node
					If TypeOf (oFXNetNVNode.NetNV.Type) Is StructType Then
						pDisableNotTrendableFields(oFXNetNVNode)
					End If
					'Item connected
				Else
					'For a StructItem, also disable not connected field node
					If TypeOf (oFXNetNVNode.NetNV.Type) Is StructType Then
						oFXNetNVNode.ForeColor = Drawing.Color.LightGray
					End If
				End If
			Next
		End If

		' The same rule applies to permanent inputs.
		oNVIsNode = pGetNode(NET_CPs_NODE_NAME)
		If oNVIsNode IsNot Nothing Then
			For Each oFXNetCPNode As FXNetCPnode In oNVIsNode.Nodes
				If Not oFXNetCPNode.NetCP.Connected Then
					'Item not connected
					oFXNetCPNode.ForeColor = Drawing.Color.LightGray
					'For a StructItem, also disable good connected field node
					If TypeOf (oFXNetCPNode.NetCP.Type) Is StructType Then
						pDisableNotTrendableFields(oFXNetCPNode)
					End If
					'Item connected
				Else
					'For a StructItem, also disable not connected field node
					If TypeOf (oFXNetCPNode.NetCP.Type) Is StructType Then
						oFXNetCPNode.ForeColor = Drawing.Color.LightGray
					End If
				End If
			Next
		End If
	End Sub

	''' <remarks>
	''' Recover the network profile and create the corresponding object.
	''' </remarks>
    Private Sub pCreateNetworkProfile(ByVal networkProfile As NetworkProfile, ByVal profileNode As System.Windows.Forms.TreeNode)
        'Create the 3 ports
        Dim oNVIsNode As New System.Windows.Forms.TreeNode(NET_NVIs_NODE_NAME, 9, 9)
        ' Images 9, 10 and 11 mark the three folders.
        Dim oNVOsNode As New System.Windows.Forms.TreeNode(NET_NVOs_NODE_NAME, 10, 10)
        Dim oCPsNode As New System.Windows.Forms.TreeNode(NET_CPs_NODE_NAME, 11, 11)

        ' All three folders are always added in this order, even when empty.
        With profileNode
            .Nodes.Add(oNVIsNode)
            .Nodes.Add(oNVOsNode)
            .Nodes.Add(oCPsNode)
        End With

        'Fill network profile branches
        For Each oNetworkNV As NetworkNV In networkProfile.NVs
            ' Invisible items get no node at all.
            If oNetworkNV.IsVisible Then
                Dim oNetNVNode As New FXNetNVnode(oNetworkNV)
                If TypeOf (oNetworkNV.Type) Is StructType Then
                    ' A struct-typed NV must also be a StructItem, or the cast throws.
                    For Each oField As IFieldItem In DirectCast(oNetworkNV, StructItem).Fields
                        oNetNVNode.Nodes.Add(pAddFieldNode(oField))
                    Next
                End If
                ' An NV whose direction is neither In nor Out gets a node that is never added to
                ' the tree.
                If oNetworkNV.Direction = eDirection.In Then
                    oNVIsNode.Nodes.Add(oNetNVNode)
                ElseIf oNetworkNV.Direction = eDirection.Out Then
                    oNVOsNode.Nodes.Add(oNetNVNode)
                End If
            End If
        Next
        ' Every visible CP goes to the permanent folder, whatever its direction.
        For Each oNetworkCP As NetworkCP In networkProfile.CPs
            If oNetworkCP.IsVisible Then
                Dim oNetCPNode As New FXNetCPnode(oNetworkCP)
                If TypeOf (oNetworkCP.Type) Is StructType Then
                    For Each oField As IFieldItem In DirectCast(oNetworkCP, StructItem).Fields
                        oNetCPNode.Nodes.Add(pAddFieldNode(oField))
                    Next
                End If
                oCPsNode.Nodes.Add(oNetCPNode)
            End If
        Next
    End Sub

	''' <summary>
	''' Disable Not Trendable Fields.
	''' </summary>
	''' <param name="netNode">Item Network Node.</param>
	''' <MetaDataID>{e4d7add1-eb9d-408c-b6a1-aed0dad1b47b}</MetaDataID>
	Private Sub pDisableNotTrendableFields(ByVal netNode As System.Windows.Forms.TreeNode)
		' Every child must be a FieldItemNode, as built by pAddFieldNode.
		For Each fieldNode As FieldItemNode In netNode.Nodes
			fieldNode.ForeColor = Drawing.Color.LightGray
			' Recursing greys nested struct fields at every depth.
			If TypeOf (fieldNode.IFieldItem.Type) Is StructType Then
				pDisableNotTrendableFields(fieldNode)
			End If
		Next
	End Sub

    ''' <summary>
    ''' Add a field to tree node
    ''' </summary>
    Private Function pAddFieldNode(ByVal fieldItem As JALBERIO.Common.Items.IFieldItem) As FieldItemNode
        Dim oFieldNode As New FieldItemNode(fieldItem)
        ' Recursion mirrors struct nesting, so a field holding a struct gets its own field
        ' children.
        If TypeOf (fieldItem.Type) Is StructType Then
            For Each oIField As JALBERIO.Common.Items.IFieldItem In DirectCast(fieldItem, JALBERIO.Common.Items.IStructItem).Fields
                oFieldNode.Nodes.Add(pAddFieldNode(oIField))
            Next
        End If
        Return oFieldNode
    End Function

    ''' <summary>
    ''' Searches direct children only and returns the first whose Text matches, or Nothing, as on
    ''' the placeholder node.
    ''' </summary>
    Private Function pGetNode(ByVal name As String) As System.Windows.Forms.TreeNode
        For Each node As System.Windows.Forms.TreeNode In Me.Nodes
            'Found node
            If name = node.Text Then Return node
        Next
        Return Nothing
    End Function
End Class
