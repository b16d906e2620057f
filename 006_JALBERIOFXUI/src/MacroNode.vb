' Builds the tree branch for a macro object. Under the macro's node it places an Inputs group, an
' Outputs group and an Attributes group, each attached only when it received at least one child,
' followed by one node per contained application object. Structured outputs and attributes have
' their fields expanded recursively into FieldItemNodes. Nested macros become new MacroNodes whose
' constructors build their own branches, so the whole macro hierarchy is expanded in a single
' construction. No visibility filtering is applied, so every input, output and attribute is
' listed.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Common
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items

Public Class MacroNode
    Inherits BaseMacroNode

    Private Const INPUTs_NODE_NAME As String = "Inputs"
    Private Const OUTPUTs_NODE_NAME As String = "Outputs"
    Private Const ATTRIBUTEs_NODE_NAME As String = "Attributes"

#Region " ***  Constructors "

    Sub New(ByVal oMacroObj As MacroObject)
        MyBase.New(oMacroObj)
        ' Fills this node during construction, so a MacroNode is complete as soon as New returns.
        pCreateMacrosNode(oMacroObj, Me)
    End Sub

#End Region

#Region " ***  Public Methods "

    Public Sub DrawConnection()
    End Sub

#End Region

    Public Sub pCreateMacrosNode(ByVal oMacroObj As MacroObject, ByVal oMacroNode As TreeNode)

        ' The group nodes are created up front with fixed icons (1 for inputs, 2 for outputs, 4
        ' for attributes) and are attached below only if they end up non-empty.
        Dim oInputsNode As New TreeNode(INPUTs_NODE_NAME, 1, 1)
        Dim oOutputsNode As New TreeNode(OUTPUTs_NODE_NAME, 2, 2)
        Dim oAttributesNode As New TreeNode(ATTRIBUTEs_NODE_NAME, 4, 4)
        Dim oAttributeNode As AttributeNode
        Dim oInputNode As InputNode
        Dim oOutputNode As OutputNode
        Dim oMacroInputNode As MacroNode
        Dim oApplicationNode As NativeObjNode

        If Not oMacroObj.Inputs Is Nothing Then
            For Each oInput As FX.Objects.Input In oMacroObj.Inputs
                oInputNode = New InputNode(oInput)
                oInputsNode.Nodes.Add(oInputNode) 'add input node to its main node
            Next
        End If
        ' Empty groups are left out, so a macro with no inputs shows no Inputs node at all.
        If oInputsNode.Nodes.Count <> 0 Then
            oMacroNode.Nodes.Add(oInputsNode) 'add inputs note to the main node
        End If

        If Not oMacroObj.Outputs Is Nothing Then
            For Each oOutput As FX.Objects.Output In oMacroObj.Outputs
                oOutputNode = New OutputNode(oOutput)
                'try if this output node is a struct item
                If TypeOf oOutput.Type Is JALBERIO.Common.Types.StructType Then
                    ' The cast to StructItem runs only for outputs whose Type is a StructType, so
                    ' it relies on struct-typed outputs being StructItems.
                    For Each oField As IFieldItem In DirectCast(oOutput, JALBERIO.Common.Items.StructItem).Fields
                        oOutputNode.Nodes.Add(pAddFieldNode(oField))
                    Next
                End If
                oOutputsNode.Nodes.Add(oOutputNode) 'add output node to its main node
            Next
        End If
        If oOutputsNode.Nodes.Count <> 0 Then
            oMacroNode.Nodes.Add(oOutputsNode) 'add outputs note to the main node
        End If

        If Not oMacroObj.Attributes Is Nothing Then
            For Each oAttribute As FX.Objects.Attribute In oMacroObj.Attributes
                oAttributeNode = New AttributeNode(oAttribute)
                'try if this attribute node is a struct item
                If TypeOf oAttribute.Type Is JALBERIO.Common.Types.StructType Then
                    For Each oField As IFieldItem In DirectCast(oAttribute, JALBERIO.Common.Items.StructItem).Fields
                        oAttributeNode.Nodes.Add(pAddFieldNode(oField))
                    Next
                End If
                oAttributesNode.Nodes.Add(oAttributeNode) 'add attribute node to its main node
            Next
        End If
        If oAttributesNode.Nodes.Count <> 0 Then
            oMacroNode.Nodes.Add(oAttributesNode) 'add attributes note to the main node
        End If

        If Not oMacroObj.AppObjects Is Nothing Then
            For Each oAppObj As FX.Objects.AppObject In oMacroObj.AppObjects
                ' Any application object that is not a MacroObject is cast to NativeObject, so the
                ' collection is expected to hold only these two kinds.
                If TypeOf oAppObj Is MacroObject Then
                    oMacroInputNode = New MacroNode(DirectCast(oAppObj, MacroObject))
                    DrawConnection()
                    oMacroNode.Nodes.Add(oMacroInputNode)
                Else
                    oApplicationNode = New NativeObjNode(DirectCast(oAppObj, NativeObject))
                    ' Passes the application object's UserName to the new node before the node is
                    ' attached here.
                    oApplicationNode.SetUserName(oAppObj.UserName)
                    oApplicationNode.DrawConnection()
                    oMacroNode.Nodes.Add(oApplicationNode)
                End If
            Next

        End If
    End Sub

    Private Function pGetNode(ByVal name As String) As TreeNode
        For Each oNode As TreeNode In Nodes
            If name = oNode.Text Then
                Return oNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a node for a field and, when that field is itself a struct, adds one child per
    ''' sub-field by recursion, so the subtree depth matches the struct nesting. For example, a
    ''' struct with one struct field holding two scalars yields a node with one child that has two
    ''' leaves.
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

End Class
