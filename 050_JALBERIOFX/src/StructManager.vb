' Builds trees of FieldItem objects for struct types from a TypeBuilder and an XML node of field
' values. It then decorates those trees with parent links, path keys and byte offsets, clones or
' resets them, and converts their leaf values to and from a flat string. BuildFieldItems creates
' the tree. SetFieldItemsParent, SetFieldItemsKey and SetFieldItemsOffset must run on it
' afterwards, because neither building nor cloning fills in parents, keys or offsets. GetValue,
' GetArray, GetString and SetValues all use the same single-space separator, so a flat string, an
' array of Singles and the leaf values of a tree can be converted into one another.
Imports JALBERIO.FX
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Values
Imports System.Xml
Imports System.Text
Namespace JALBERIO.FX
Public Class StructManager
#Region " Private Members "
    Private Const XML_ELEM_VALUE As String = "Value"
    Private Const XML_ELEM_DEFAULT As String = "Default"
    Private Const XML_ELEM_DEF_VALUE As String = "DefaultValue"
    Private Const XML_ELEM_FIELDS As String = "Fields"
    ''' <summary>
    ''' Leaf values in the flat form are joined by exactly one space.
    ''' </summary>
    Private Const STRUCT_VALUE_SEPARATOR As Char = " "c

#End Region

#Region " Public Methods "

    Shared Function BuildFieldItems(ByVal structType As StructType, ByVal fieldsNode As XmlNode, ByVal typeBuilder As TypeBuilder) As FieldItems
        Dim oFieldItems As New FieldItems
        Dim index As Integer = 0
        Dim oFieldType As VariableType
        ' In an array struct, every element shares the type of the first field, which is built
        ' once. The struct therefore needs at least one field.
        If structType.IsArray Then
            oFieldType = typeBuilder.Build(structType.Fields(0).TypeID)
            For Each field As Types.Field In structType.Fields
                ' The XML node may be Nothing, in which case pBuildFieldItem builds the field
                ' without a default value.
                Dim oFieldNode As XmlNode = pRetrieveFieldNode(fieldsNode, field.Name)
                Dim oFieldItem As FieldItem = pBuildFieldItem(oFieldNode, field, oFieldType, index, typeBuilder)
                index += 1
                oFieldItems.Add(oFieldItem)
            Next
        Else
            For Each field As Types.Field In structType.Fields
                oFieldType = typeBuilder.Build(field.TypeID)
                Dim oFieldNode As XmlNode = pRetrieveFieldNode(fieldsNode, field.Name)
                Dim oFieldItem As FieldItem = pBuildFieldItem(oFieldNode, field, oFieldType, index, typeBuilder)
                index += 1
                oFieldItems.Add(oFieldItem)
            Next
        End If
        Return oFieldItems
    End Function

    ''' <summary>
    ''' Struct-typed fields are skipped rather than recursed into, so nested leaves keep their
    ''' values. Every leaf must have a child node named after it that holds a Value element with
    ''' text, because the lookups are dereferenced without checks.
    ''' </summary>
    Shared Sub SetFieldItemsValues(ByVal fieldItems As FieldItems, ByVal fieldsNode As XmlNode)
        For Each field As FieldItem In fieldItems
            If Not TypeOf field.VarType Is StructType Then
                Dim oFieldNode As XmlNode = fieldsNode.SelectSingleNode(field.Name)
                Dim sValue As String = oFieldNode.SelectSingleNode(XML_ELEM_VALUE).FirstChild.Value
                field.Value = Converter.GetValue(field.VarType, sValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Top-level fields get the owning item as parent, and nested fields get their containing
    ''' FieldItem. RetrieveRoot depends on this chain.
    ''' </summary>
    Shared Sub SetFieldItemsParent(ByVal oBaseItem As BaseItem, ByVal oFieldItems As FieldItems)
        For Each field As FieldItem In oFieldItems
            field.SetParent(oBaseItem)
            If TypeOf field.VarType Is StructType Then SetFieldItemsParent(field, field.Fields)
        Next
    End Sub

    Shared Sub SetFieldItemsKey(ByVal sParentKey As String, ByVal oFieldItems As FieldItems)
        For Each field As FieldItem In oFieldItems
            ' Keys are backslash paths. For example, parent key "Root" with field "Pos" containing
            ' "X" gives "Root\Pos" and "Root\Pos\X".
            field.Key = sParentKey & "\" & field.Name
            If TypeOf field.VarType Is StructType Then SetFieldItemsKey(field.Key, field.Fields)
        Next
    End Sub

    ''' <summary>
    ''' Offsets accumulate from zero. For example, fields of sizes 2, 4 and 2 get offsets 0, 2 and
    ''' 6, and FieldItem.SetOffset carries each offset into any nested fields.
    ''' </summary>
    Shared Sub SetFieldItemsOffset(ByVal fields As FieldItems)
        Dim offset As Int16 = 0
        For Each field As FieldItem In fields
            field.SetOffset(offset)
            offset += field.VarType.Size
        Next
    End Sub

    ''' <summary>
    ''' Only the name, type, index and default value are copied, through pCloneField. Current
    ''' values, parents, keys and offsets are not copied, so the Set helpers must run again on the
    ''' clone.
    ''' </summary>
    Shared Function Clone(ByVal fields As FieldItems) As FieldItems
        Dim oNewFields As New FieldItems
        Dim oNewField As FieldItem
        For Each field As FieldItem In fields
            oNewField = pCloneField(field)
            oNewFields.Add(oNewField)
            If TypeOf field.VarType Is StructType Then
                oNewField.Fields = Clone(field.Fields)
            End If
        Next
        Return oNewFields
    End Function

    ''' <summary>
    ''' Climbs through FieldItem parents until it reaches a parent that is not a FieldItem. It
    ''' returns Nothing if the parents were never set.
    ''' </summary>
    Shared Function RetrieveRoot(ByVal field As FieldItem) As BaseItem
        Dim oParent As BaseItem = field.Parent
        If TypeOf oParent Is FieldItem Then
            Return RetrieveRoot(CType(oParent, FieldItem))
        Else
            Return oParent
        End If
    End Function

    Shared Sub ResetFields(ByVal fields As FieldItems)
        For Each field As FieldItem In fields
            If Not TypeOf field.VarType Is StructType Then
                ' Leaves whose type has an invalid value are reset to it. All other leaves go back
                ' to their default, and structs are handled recursively.
                If field.VarType.ExistInvalid Then
                    field.ResetToInvalid()
                Else
                    field.ResetToDefault()
                End If
            Else
                ResetFields(field.Fields)
            End If
        Next
    End Sub

    Shared Sub ResetFieldsToDefault(ByVal fields As FieldItems)
        For Each field As FieldItem In fields
            If Not TypeOf field.VarType Is StructType Then
                field.ResetToDefault()
            Else
                ResetFieldsToDefault(field.Fields)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Flattens the tree depth-first. For example, a=1 and b{c=2, d=3} gives "1 2 3". CStr uses the
    ''' current culture, and a leaf without a value adds nothing, not even a separator.
    ''' </summary>
    Shared Function GetValue(ByVal fields As FieldItems) As String
        Dim sb As New StringBuilder
        For Each field As FieldItem In fields
            If Not TypeOf field.VarType Is StructType Then
                If field.Value IsNot Nothing Then
                    If sb.Length = 0 Then
                        sb.Append(CStr(field.Value.ToSingle))
                    Else
                        sb.Append(STRUCT_VALUE_SEPARATOR)
                        sb.Append(CStr(field.Value.ToSingle))
                    End If
                Else
                    sb.Append("")
                End If
            Else
                If sb.Length = 0 Then
                    sb.Append(GetValue(field.Fields))
                Else
                    sb.Append(STRUCT_VALUE_SEPARATOR)
                    sb.Append(GetValue(field.Fields))
                End If

            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' "1 2.5" gives {1, 2.5}, and an empty string gives {0}. Tokens must be separated by exactly
    ''' one space, because an empty token fails Convert.ToSingle. Parsing uses the current culture,
    ''' like GetValue.
    ''' </summary>
    Shared Function GetArray(ByVal val As String) As Single()
        Dim arrRes() As Single
        If val.Length > 0 Then
            Dim arrVal() As String = val.Split(STRUCT_VALUE_SEPARATOR)
            ReDim arrRes(arrVal.GetLength(0) - 1)
            Dim i As Integer = 0
            For Each sVal As String In arrVal
                arrRes(i) = Convert.ToSingle(sVal)
                i += 1
            Next
        Else
            ReDim arrRes(0)
            arrRes(0) = 0
        End If
        Return arrRes
    End Function

    ''' <summary>
    ''' The inverse of GetArray. Appending a Single formats it with the current culture.
    ''' </summary>
    Shared Function GetString(ByVal values As Single()) As String
        Dim sb As New StringBuilder
        For Each fVal As Single In values
            If sb.Length = 0 Then
                sb.Append(fVal)
            Else
                sb.Append(STRUCT_VALUE_SEPARATOR)
                sb.Append(fVal)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The running index only moves through struct slices. Leaves read values at their own Index
    ''' within the current array. For example, values {1,2,3} with leaf a (Index 0) followed by a
    ''' struct s of Size 2 gives a=1, and s receives {2,3}, which its leaves index from 0.
    ''' </summary>
    Shared Sub SetValues(ByVal fields As FieldItems, ByVal values As Single())
        Dim index As Integer
        For Each field As FieldItem In fields
            If TypeOf field.VarType Is StructType Then
                Dim tmpArr(field.VarType.Size - 1) As Single
                Array.Copy(values, index, tmpArr, 0, tmpArr.GetLength(0))
                index += field.VarType.Size
                SetValues(field.Fields, tmpArr)
            Else
                field.Value = Converter.GetValue(field.VarType, CStr(values(field.Index)))
                index += 1
            End If
        Next
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' For a struct, the node's Fields child is used when present, otherwise the node itself, and
    ''' the nested items are built recursively. Without a node, the nested fields are built with no
    ''' defaults.
    ''' </summary>
    Private Shared Function pBuildFieldItem(ByVal fieldNode As XmlNode, ByVal field As Types.Field, ByVal fieldType As Types.VariableType, ByVal index As Integer, ByVal typeBuilder As TypeBuilder) As FieldItem
        If TypeOf fieldType Is StructType Then
            If fieldNode IsNot Nothing Then
                Dim oFields As XmlNode = fieldNode.SelectSingleNode(XML_ELEM_FIELDS)
                If oFields Is Nothing Then oFields = fieldNode
                Dim oFieldItems As FieldItems = BuildFieldItems(CType(fieldType, StructType), oFields, typeBuilder)
                Dim oFieldItem As New FieldItem(field.Name, fieldType, index)
                oFieldItem.Fields = oFieldItems
                Return oFieldItem
            Else
                Dim emptyFieldItems As FieldItems = BuildFieldItems(CType(fieldType, StructType), Nothing, typeBuilder)
                Dim emptyFieldItem As New FieldItem(field.Name, fieldType, index)
                emptyFieldItem.Fields = emptyFieldItems
                Return emptyFieldItem
            End If
        Else
            Dim oDefaultItemValue As JALBERIO.FX.Values.ItemValue = Nothing
            If fieldNode IsNot Nothing Then
                Dim sDefValNode As XmlNode = pRetrieveFieldValueNode(fieldNode)
                If sDefValNode IsNot Nothing Then
                    ' The value node must have a text child. SetDecimalPoint normalises its
                    ' decimal point before parsing.
                    Dim sDefaultValue As String = Converter.SetDecimalPoint(sDefValNode.FirstChild.Value)
                    oDefaultItemValue = Converter.GetDefault(fieldType, sDefaultValue)
                    If fieldType.ExistInvalid Then
                        ' An out-of-range default becomes the invalid value, but only for types
                        ' that define one.
                        If Converter.OutOfRange(fieldType, oDefaultItemValue) Then
                            oDefaultItemValue = Converter.GetInvalid(fieldType)
                        End If
                    End If
                End If
            End If
            If oDefaultItemValue Is Nothing Then
                ' With no default found, the three-argument constructor is used, which also
                ' computes InvalidValue.
                Return New FieldItem(field.Name, fieldType, index)
            Else
                Return New FieldItem(field.Name, fieldType, index, oDefaultItemValue)
            End If
        End If
    End Function


    ''' <summary>
    ''' Picks the constructor the same way pBuildFieldItem does, so a clone keeps its default value
    ''' only when the original had one.
    ''' </summary>
    Private Shared Function pCloneField(ByVal field As FieldItem) As FieldItem
        If field.DefaultValue Is Nothing Then
            Return New FieldItem(field.Name, field.VarType, field.Index)
        Else
            Return New FieldItem(field.Name, field.VarType, field.Index, field.DefaultValue)
        End If
    End Function

    ''' <summary>
    ''' The lookup order is Value, then DefaultValue, then Default. When none is present, the
    ''' function falls through and returns Nothing.
    ''' </summary>
    Private Shared Function pRetrieveFieldValueNode(ByVal fieldNode As XmlNode) As XmlNode
        Dim valueNode As XmlNode = fieldNode.SelectSingleNode(XML_ELEM_VALUE)
        If valueNode IsNot Nothing Then
            Return valueNode
        Else
            valueNode = fieldNode.SelectSingleNode(XML_ELEM_DEF_VALUE)
            If valueNode IsNot Nothing Then
                Return valueNode
            Else
                valueNode = fieldNode.SelectSingleNode(XML_ELEM_DEFAULT)
                If valueNode IsNot Nothing Then
                    Return valueNode
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The field name is used as an XPath expression. A single match, or none, returns Item(0) or
    ''' Nothing. With several matches, the last one that has more than one child node wins, or
    ''' Nothing if none has. A parent of Nothing yields Nothing.
    ''' </summary>
    Private Shared Function pRetrieveFieldNode(ByVal parentNode As XmlNode, ByVal fieldName As String) As XmlNode
        If parentNode IsNot Nothing Then
            Dim fieldNodes As XmlNodeList = parentNode.SelectNodes(fieldName)
            If fieldNodes.Count > 1 Then
                For Each fieldNode As XmlNode In fieldNodes
                    If fieldNode.ChildNodes.Count > 1 Then pRetrieveFieldNode = fieldNode
                Next
            Else
                Return fieldNodes.Item(0)
            End If
        End If
    End Function

#End Region

End Class
End Namespace
