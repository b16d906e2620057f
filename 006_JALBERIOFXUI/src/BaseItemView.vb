' Builds the tree nodes that show a macro object and everything it contains. An FXMacroNode fills
' its own subtree while it is being constructed. Grouping nodes for inputs, outputs and attributes
' come first, then one node per contained application object, and nested macros build their
' subtrees through the same constructor. The leaf node classes each wrap one model item, set its
' display text and icon index, and hand the item back through a read-only property, so code that
' receives a selected node can cast it and reach the underlying object.
Imports System.Windows.Forms

Imports JALBERIO.FX.Objects

Public Class FXMacroNode
  Inherits TreeNode

  ''' <summary>
  ''' Kept so the MacroObj property can return the macro this node was built from, for example to a
  ''' detail view that casts the selected node.
  ''' </summary>
  Private moMacroObj As MacroObject

  Public Sub New(ByVal oMacroObj As MacroObject)
    MyBase.New()

    moMacroObj = oMacroObj
    Me.Text = moMacroObj.UserName
    Me.ImageIndex = 23
    Me.SelectedImageIndex = 23

    ' The whole subtree is built here, so the tree is complete once the constructor returns and
    ' its depth follows the macro nesting.
    Call pCreateMacrosNode(moMacroObj, Me)

  End Sub

  Public ReadOnly Property MacroObj() As MacroObject
    Get
      Return moMacroObj
    End Get
  End Property

  Public Sub pCreateMacrosNode(ByVal oMacroObj As MacroObject, ByVal oMacroNode As TreeNode)

    Dim oAttributeNode As FXAttributeNode
    Dim oInputNode As FXInputNode
    Dim oMacroChildNode As FXMacroNode
    Dim oNativeObjNode As FXNativeObjectNode
    Dim oOutputNode As FXOutputNode

    ' Each group node is created up front but attached only if it received at least one child, so
    ' a macro without inputs shows no empty Inputs folder.
    Dim oInputsNode As New TreeNode("Inputs", 1, 1)
    Dim oOutputsNode As New TreeNode("Outputs", 2, 2)
    Dim oAttributesNode As New TreeNode("Attributes", 4, 4)

    Dim oInput As Input
    Dim oOutput As Output
    Dim oAttribute As Attribute
    Dim oAppObjChild As AppObject

    ' INPUTS PARENT NODE
    If Not oMacroObj.Inputs Is Nothing Then
      For Each oInput In oMacroObj.Inputs
        oInputNode = New FXInputNode(oInput)
        oInputsNode.Nodes.Add(oInputNode)
      Next
    End If

    If oInputsNode.Nodes.Count <> 0 Then
      oMacroNode.Nodes.Add(oInputsNode)
    End If

    ' OUTPUTS PARENT NODE
    If Not oMacroObj.Outputs Is Nothing Then
      For Each oOutput In oMacroObj.Outputs
        oOutputNode = New FXOutputNode(oOutput)
        oOutputsNode.Nodes.Add(oOutputNode)
      Next
    End If

    If oOutputsNode.Nodes.Count <> 0 Then
      oMacroNode.Nodes.Add(oOutputsNode)
    End If

    ' ATTRIBUTES PARENT NODE
    If Not oMacroObj.Attributes Is Nothing Then
      For Each oAttribute In oMacroObj.Attributes
        oAttributeNode = New FXAttributeNode(oAttribute)
        oAttributesNode.Nodes.Add(oAttributeNode)
      Next
    End If

    If oAttributesNode.Nodes.Count <> 0 Then
      oMacroNode.Nodes.Add(oAttributesNode)
    End If

    ' APPOBJECT CHILDREN NODES
    For Each oAppObjChild In oMacroObj.AppObjects
      If TypeOf (oAppObjChild) Is MacroObject Then
        oMacroChildNode = New FXMacroNode(oAppObjChild)
        oMacroNode.Nodes.Add(oMacroChildNode)
      Else
        oNativeObjNode = New FXNativeObjectNode(oAppObjChild)
        oNativeObjNode.SetUserName(oAppObjChild.UserName)
        oMacroNode.Nodes.Add(oNativeObjNode)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Searches only this node's direct children and returns the first whose Text equals name, or
  ''' Nothing when none match.
  ''' </summary>
  Private Function pGetNode(ByVal name As String) As TreeNode
    For Each node As TreeNode In Me.Nodes
      If name = node.Text Then
        Return node
      End If
    Next
    Return Nothing
  End Function
End Class

Public Class FXInputNode
  Inherits TreeNode

  Private moInput As Input

  Public Sub New(ByVal input As Input)
    MyBase.New()
    Me.Text = input.Name
    ' Mandatory inputs use icon 37 and optional ones use 5; copying the index to
    ' SelectedImageIndex keeps the icon unchanged when the node is selected.
    If input.Mandatory = True Then
      Me.ImageIndex = 37
    Else
      Me.ImageIndex = 5
    End If
    Me.SelectedImageIndex = Me.ImageIndex

    moInput = input
  End Sub

  Public ReadOnly Property Input() As Input
    Get
      Return moInput
    End Get
  End Property

End Class

Public Class FXOutputNode
  Inherits TreeNode

  Private moOutput As Output

  Public Sub New(ByVal output As Output)
    MyBase.New()
    Me.Text = output.Name
    If output.Internal = True Then
      Me.ImageIndex = 7
      Me.SelectedImageIndex = Me.ImageIndex
    Else
      Me.ImageIndex = 6
      Me.SelectedImageIndex = Me.ImageIndex
    End If
    moOutput = output
  End Sub

  Public ReadOnly Property Output() As Output
    Get
      Return moOutput
    End Get
  End Property

End Class

Public Class FXAttributeNode
  Inherits TreeNode

  Private moAttribute As Attribute

  Public Sub New(ByVal attribute As Attribute)

    MyBase.New()

    Me.Text = attribute.Name
    Me.ImageIndex = 8
    Me.SelectedImageIndex = Me.ImageIndex
    moAttribute = attribute

  End Sub

  Public ReadOnly Property Attribute() As Attribute
    Get
      Return moAttribute
    End Get
  End Property

End Class

Public Class FXFieldNode
  Inherits TreeNode

  Private moField As BaseItem

  Public Sub New(ByVal fItem As BaseItem)
    MyBase.New()

    Me.Text = fItem.Name
    ' An item that is none of the three types keeps the TreeNode default index of -1, so the
    ' tree's own default image is used.
    If TypeOf fItem Is Output Then
      Me.ImageIndex = 25 ' Field output
    ElseIf TypeOf fItem Is Input Then
      Me.ImageIndex = 24 ' Field input
    ElseIf TypeOf fItem Is Attribute Then
      Me.ImageIndex = 26 ' Field attribute
    End If

    Me.SelectedImageIndex = Me.ImageIndex
    moField = fItem
  End Sub

  Public ReadOnly Property Field() As BaseItem
    Get
      Return moField
    End Get
  End Property

End Class
