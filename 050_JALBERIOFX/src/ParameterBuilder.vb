' Turns XML parameter nodes into Parameter objects, resolving each SNVTType name through the
' TypeBuilderEx passed to the constructor, and refreshes already-built Parameters from newer XML.
' BuildParameters walks the children of a parameters node and builds each one either plainly or
' with a backslash-separated global key rooted at the parent node's name; Elements and Fields
' children recurse through the inner-parameter helpers. UpdateParameters finds each existing
' parameter by key and overwrites its value, global key, nested elements and struct fields. It
' rebuilds the inner lists by position through pUpdateParameter, so their types and names come
' from the existing objects and not from the XML.
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports System.Collections.Generic
Imports JALBERIO.Common.Services

Namespace JALBERIO.FX

Public Class ParameterBuilder

#Region " Constant Fields "

    Private Const XML_ELEM_PARAMS_NAME As String = "Name"
    ''' <summary>
    ''' Read as a child element while building and as an attribute of the parameter node while
    ''' updating.
    ''' </summary>
    Private Const XML_ELEM_PARAMS_KEY As String = "Key"
    Private Const XML_ELEM_PARAMS_TYPE As String = "SNVTType"
    Private Const XML_ELEM_PARAMS_VALUE As String = "Value"
    Private Const XML_ELEM_PARAMS_DEFAULT_VALUE As String = "DefaultValue"
    Private Const XML_ELEM_PARAMS_DISP_CHANGEABLE As String = "DisplayChangeable"
    Private Const XML_ELEM_PARAMS_ELEMENTS As String = "Elements"
    Private Const XML_ELEM_PARAMS_ELEMENT As String = "ELEMENT"
    Private Const XML_ELEM_PARAMS_ELEMENT_FIELDS As String = "Fields"

#End Region

    Private m_typeBuilder As Types.TypeBuilderEx

    Public Sub New(ByVal typeBuilder As Types.TypeBuilderEx)
        m_typeBuilder = typeBuilder
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty collection, when parameterNode is Nothing. Comment nodes are
    ''' skipped here but not inside Elements or Fields, where every child node is built. With global
    ''' keys, every key is rooted at the name of parameterNode's parent, so the node must have a
    ''' parent.
    ''' </summary>
    Public Function BuildParameters(ByVal parameterNode As Xml.XmlNode, ByVal withGlobalKey As Boolean) As Parameters

        Dim parameters As Parameters = Nothing
        If (Not parameterNode Is Nothing) Then
            parameters = New Parameters()
            Dim param As Parameter
            For Each parameterNodeChild As Xml.XmlNode In parameterNode
                If parameterNodeChild.NodeType <> Xml.XmlNodeType.Comment Then

                    If withGlobalKey Then
                        param = DirectCast(pBuildParameterWithKey(parameterNodeChild, parameterNode.ParentNode.Name), Parameter)
                    Else
                        param = DirectCast(pBuildParameter(parameterNodeChild), Parameter)
                    End If

                    parameters.Add(param)
                End If
            Next
        End If
        Return parameters
    End Function

    Public Function BuildParameters(ByVal parameterNode As Xml.XmlNode) As Parameters
        Return BuildParameters(parameterNode, False)
    End Function

    Public Sub UpdateParameters(parameters As Parameters, ByVal parameterNode As Xml.XmlNode)

        Dim innerParams As IList(Of IParameter) = Nothing

        Dim paramKey As String
        Dim strName As String
        Dim strValue As String
        Dim oTypeValue As Value
        Dim param As Parameter
        For Each xParam As Xml.XmlNode In parameterNode.ChildNodes

            ' Strips one leading underscore so that a node named _12 looks up key 12, matching the
            ' key pBuildParameter derives from the same name. Every child must name an existing
            ' parameter, because an unmatched key returns Nothing and the member accesses below
            ' then fail.
            If xParam.Name.StartsWith("_") Then
                strName = xParam.Name.Remove(0, 1)
            Else
                strName = xParam.Name
            End If
            paramKey = ""
            ' Requires a Value child whose first node carries the text.
            strValue = xParam.SelectSingleNode(XML_ELEM_PARAMS_VALUE).FirstChild.Value

            param = parameters(strName)

            ' The global key changes only when the node carries a Key attribute; otherwise the key
            ' set during loading is kept.
            Dim xmlKey As Xml.XmlAttribute = xParam.Attributes(XML_ELEM_PARAMS_KEY)

            If Not xmlKey Is Nothing Then
                paramKey = xmlKey.Value
                param.SetGlobalkey(paramKey)
            End If

            ' A parameter without a type ends up with its Value set to Nothing.
            If Not param.Type Is Nothing Then
                oTypeValue = DirectCast(param.Type, AbstractType).CreateValue(strValue)
            Else
                oTypeValue = Nothing
            End If

            param.Value = DirectCast(oTypeValue, Value)

            ' Inner lists are rebuilt by position from the existing ones, so the Elements and
            ' Fields nodes must be present whenever the parameter already has nested parameters or
            ' fields.
            If Not param.NestedParameters Is Nothing Then
                Dim xElements As Xml.XmlNode = xParam.SelectSingleNode(XML_ELEM_PARAMS_ELEMENTS)
                innerParams = pBuildInnerParameters(CType(param.NestedParameters, System.Collections.IEnumerable), xElements)
                param.SetNestedParams(innerParams)
            End If
            If Not param.Fields Is Nothing Then
                Dim xFields As Xml.XmlNode = xParam.SelectSingleNode(XML_ELEM_PARAMS_ELEMENT_FIELDS)
                innerParams = pBuildInnerParameters(CType(param.Fields, System.Collections.IEnumerable), xFields)
                param.SetFields(innerParams)
            End If

        Next
    End Sub

#Region " Private Methods "

    Private Function pBuildParameter(ByVal paramNode As System.Xml.XmlNode) As IParameter

        Dim strName As String = Nothing
        Dim strKey As String = Nothing
        Dim strType As String = Nothing
        Dim strValue As String = Nothing
        Dim bDispChangeable As Boolean
        Dim newSNVTType As Type = Nothing
        Dim oSNVTTypeValue As Value = Nothing
        Dim oStructTypeFields As IList(Of IParameter) = Nothing
        Dim oInnerParams As IList(Of IParameter) = Nothing

        strName = String.Empty
        strKey = String.Empty
        strType = String.Empty
        newSNVTType = Nothing
        strValue = String.Empty
        oSNVTTypeValue = Nothing
        oInnerParams = Nothing
        oStructTypeFields = Nothing

        ' The key defaults to the element name minus its first character, so _7 gives 7; a Key
        ' child element read later in the loop overrides it.
        strKey = paramNode.Name.Substring(1)

        ' Children are handled in document order, so when both Value and DefaultValue are present
        ' the later one wins. The type may appear after the value, because CreateValue runs only
        ' after the loop.
        For Each elem As Xml.XmlNode In paramNode
            Select Case elem.Name
                Case XML_ELEM_PARAMS_NAME
                    strName = elem.FirstChild.Value
                Case XML_ELEM_PARAMS_KEY
                    strKey = elem.FirstChild.Value
                Case XML_ELEM_PARAMS_TYPE
                    strType = elem.FirstChild.Value
                    newSNVTType = m_typeBuilder.Build(strType)

                    '' Added to support update parameters 
                Case XML_ELEM_PARAMS_VALUE, XML_ELEM_PARAMS_DEFAULT_VALUE
                    strValue = ""
                    If elem.FirstChild IsNot Nothing Then
                        strValue = elem.FirstChild.Value
                    End If
                Case XML_ELEM_PARAMS_DISP_CHANGEABLE
                    ' The presence of the element alone sets the flag; its content is not read.
                    bDispChangeable = True
                Case XML_ELEM_PARAMS_ELEMENTS
                    oInnerParams = pBuildInnerParameters(elem)
                Case XML_ELEM_PARAMS_ELEMENT_FIELDS
                    oStructTypeFields = pBuildInnerParameters(elem)
            End Select
        Next

        ' Struct parameters and parameters without a SNVTType get no Value; their data lives in
        ' the generated or supplied fields.
        If Not (newSNVTType Is Nothing OrElse TypeOf (newSNVTType) Is StructType) Then
            oSNVTTypeValue = DirectCast(newSNVTType, AbstractType).CreateValue(strValue)
        End If

        Dim param As New Parameter(strName, newSNVTType, bDispChangeable)
        With param
            .Key = strKey
            .Value = oSNVTTypeValue
        End With
        param.SetNestedParams(oInnerParams)
        ' The constructor has already generated fields from a struct type. An explicit Fields
        ' element replaces them; otherwise the generated fields stay.
        If Not oStructTypeFields Is Nothing Then param.SetFields(oStructTypeFields)

        Return param
    End Function

    Private Function pBuildParameterWithKey(ByVal paramNode As System.Xml.XmlNode, ByVal parentGlobalKey As String) As IParameter

        Dim strName As String = Nothing
        Dim strKey As String = Nothing
        Dim strType As String = Nothing
        Dim strValue As String = Nothing
        Dim bDispChangeable As Boolean
        Dim newSNVTType As Type = Nothing
        Dim oSNVTTypeValue As Value = Nothing
        Dim oStructTypeFields As IList(Of IParameter) = Nothing
        Dim oInnerParams As IList(Of IParameter) = Nothing

        strName = String.Empty
        strKey = String.Empty
        strType = String.Empty
        newSNVTType = Nothing
        strValue = String.Empty
        oSNVTTypeValue = Nothing
        oInnerParams = Nothing
        oStructTypeFields = Nothing

        strKey = paramNode.Name.Substring(1)

        For Each elem As Xml.XmlNode In paramNode
            Dim val As Integer
            Select Case elem.Name
                Case XML_ELEM_PARAMS_NAME
                    strName = elem.FirstChild.Value
                Case XML_ELEM_PARAMS_KEY
                    strKey = elem.FirstChild.Value
                Case XML_ELEM_PARAMS_TYPE
                    strType = elem.FirstChild.Value
                    newSNVTType = m_typeBuilder.Build(strType)

                    '' Added to support update parameters 
                Case XML_ELEM_PARAMS_VALUE, XML_ELEM_PARAMS_DEFAULT_VALUE
                    strValue = ""
                    If elem.FirstChild IsNot Nothing Then
                        strValue = elem.FirstChild.Value
                    End If
                Case XML_ELEM_PARAMS_DISP_CHANGEABLE
                    bDispChangeable = True
                Case XML_ELEM_PARAMS_ELEMENTS
                    ' strKey holds whatever has been read so far, so a Key element placed after
                    ' Elements or Fields does not change the nested paths. A numeric key extends
                    ' the path, so parent Params with key 3 gives Params\3, while a non-numeric
                    ' key passes the parent path through unchanged.
                    If Integer.TryParse(strKey, val) Then
                        oInnerParams = pBuildInnerParametersWithKey(elem, parentGlobalKey + "\" + strKey, True)
                    Else
                        oInnerParams = pBuildInnerParametersWithKey(elem, parentGlobalKey, True)
                    End If
                Case XML_ELEM_PARAMS_ELEMENT_FIELDS
                    If Integer.TryParse(strKey, val) Then
                        oStructTypeFields = pBuildInnerParametersWithKey(elem, parentGlobalKey + "\" + strKey, False)
                    Else
                        oStructTypeFields = pBuildInnerParametersWithKey(elem, parentGlobalKey, False)
                    End If
            End Select
        Next

        If Not (newSNVTType Is Nothing OrElse TypeOf (newSNVTType) Is StructType) Then
            oSNVTTypeValue = DirectCast(newSNVTType, AbstractType).CreateValue(strValue)
        End If

        Dim param As New Parameter(strName, newSNVTType, bDispChangeable)
        With param
            .Key = strKey
            .Value = oSNVTTypeValue
        End With
        ' The parameter's own global key follows the same rule: Params with key 3 gives Params\3,
        ' and with key Speed it stays Params.
        If Not parentGlobalKey Is Nothing Then
            Dim val As Integer
            If Integer.TryParse(strKey, val) Then
                param.SetGlobalkey(parentGlobalKey + "\" + strKey)
            Else
                param.SetGlobalkey(parentGlobalKey)
            End If
        End If
        param.SetNestedParams(oInnerParams)
        If Not oStructTypeFields Is Nothing Then param.SetFields(oStructTypeFields)

        Return param
    End Function

    Private Function pUpdateParameter(ByVal originalParam As Parameter, ByVal paramNode As System.Xml.XmlNode) As IParameter

        Dim strKey As String = Nothing
        Dim strGlobalKey As String
        Dim strName As String = Nothing
        Dim strValue As String = Nothing
        Dim bDispChangeable As Boolean
        Dim newSNVTType As Type = Nothing
        Dim oSNVTTypeValue As Value = Nothing
        Dim oInnerParams As IList(Of IParameter) = Nothing
        Dim oStructTypeFields As IList(Of IParameter) = Nothing

        ' Name, key, type and display flag come from the existing parameter. Its current value is
        ' the fallback whenever the XML gives no usable value.
        strKey = originalParam.Key
        strName = CType(originalParam, Item).Name
        newSNVTType = originalParam.Type
        oSNVTTypeValue = originalParam.Value
        strGlobalKey = ""

        Dim globalKeyAttrib As Xml.XmlAttribute = paramNode.Attributes(XML_ELEM_PARAMS_KEY)
        Dim elementsNode As Xml.XmlNode
        Dim fieldNode As Xml.XmlNode

        ' Without a Key attribute, the rebuilt parameter gets an empty global key instead of the
        ' one the original carried.
        If globalKeyAttrib IsNot Nothing Then
            strGlobalKey = globalKeyAttrib.Value
        End If

        Dim valueNode As Xml.XmlNode = paramNode.SelectSingleNode(XML_ELEM_PARAMS_VALUE)

        If Not valueNode Is Nothing Then
            strValue = valueNode.InnerText

            ' An empty value text leaves the old value in place, and any exception from
            ' CreateValue is swallowed with the same result.
            If Not originalParam.Type Is Nothing AndAlso strValue <> "" Then
                Try
                    oSNVTTypeValue = DirectCast(originalParam.Type, AbstractType).CreateValue(strValue)
                Catch
                End Try
            End If
        End If

        bDispChangeable = originalParam.DisplayChangeable

        If Not originalParam.NestedParameters Is Nothing Then
            elementsNode = paramNode.SelectSingleNode(XML_ELEM_PARAMS_ELEMENTS)
            oInnerParams = pBuildInnerParameters(CType(originalParam.NestedParameters, System.Collections.IEnumerable), elementsNode)
        End If
        If Not originalParam.Fields Is Nothing Then
            fieldNode = paramNode.SelectSingleNode(XML_ELEM_PARAMS_ELEMENT_FIELDS)
            oStructTypeFields = pBuildInnerParameters(CType(originalParam.Fields, System.Collections.IEnumerable), fieldNode)
        End If

        ' A fresh Parameter is created and the original is left untouched, so the caller's list
        ' receives new objects. A struct type regenerates its fields in the constructor before the
        ' rebuilt ones replace them.
        Dim param As New Parameter(strName, newSNVTType, bDispChangeable)
        param.Key = strKey
        param.SetGlobalkey(strGlobalKey)
        param.SetNestedParams(oInnerParams)
        If Not oStructTypeFields Is Nothing Then param.SetFields(oStructTypeFields)
        ' Struct parameters keep Value unset; a parameter with no type is not a StructType, so it
        ' still receives the original value.
        If Not TypeOf (param.Type) Is StructType Then
            param.Value = oSNVTTypeValue
        End If

        Return param
    End Function

    Private Function pBuildInnerParametersWithKey(ByVal Elements As Xml.XmlNode, ByVal parentGlobalKey As String, ByVal element As Boolean) As IList(Of IParameter)
        Dim parameters As IList(Of IParameter) = New List(Of IParameter)

        ' Element entries are numbered from 1. With element True, each child's path gains \1, \2
        ' and so on before its own numeric key, as in Params\3\1, while Fields children share the
        ' parent path.
        Dim i As Integer = 1

        For Each innerParam As Xml.XmlNode In Elements.ChildNodes
            Dim tempGlobalKey As String = parentGlobalKey
            If element Then
                tempGlobalKey = tempGlobalKey + "\" + i.ToString()
            End If
            Dim param As IParameter = pBuildParameterWithKey(innerParam, tempGlobalKey)
            parameters.Add(param)
            i = i + 1
        Next

        Return parameters
    End Function

    ''' <summary>
    ''' Builds every child node, comments included, without global keys.
    ''' </summary>
    Private Function pBuildInnerParameters(ByVal Elements As Xml.XmlNode) As IList(Of IParameter)

        Dim parameters As IList(Of IParameter) = New List(Of IParameter)

        For Each innerParam As Xml.XmlNode In Elements.ChildNodes
            Dim param As IParameter = pBuildParameter(innerParam)
            parameters.Add(param)
        Next

        Return parameters
    End Function

    ''' <summary>
    ''' Pairs XML children with existing parameters by position. When the XML has more children,
    ''' every extra child is built from the last existing parameter, so 2 existing parameters and 4
    ''' children use templates 0, 1, 1, 1. When the XML has fewer children, the trailing existing
    ''' parameters are dropped. At least one existing parameter is needed if the XML has any
    ''' children, since the fallback reads index i - 1.
    ''' </summary>
    Private Function pBuildInnerParameters(innerParams As System.Collections.IEnumerable, ByVal Elements As Xml.XmlNode) As IList(Of IParameter)

        Dim existingParameters As IList(Of IParameter) = New List(Of IParameter)

        For Each param As IParameter In innerParams
            existingParameters.Add(param)
        Next

        Dim parameters As IList(Of IParameter) = New List(Of IParameter)

        Dim i As Integer
        Dim recreatedParam As IParameter = Nothing

        For Each innerParam As Xml.XmlNode In Elements.ChildNodes
            If i < existingParameters.Count Then
                recreatedParam = pUpdateParameter(CType(existingParameters(i), Parameter), innerParam)
                i += 1
            Else
                recreatedParam = pUpdateParameter(CType(existingParameters(i - 1), Parameter), innerParam)
            End If
            parameters.Add(recreatedParam)
        Next

        Return parameters
    End Function

#End Region

End Class

End Namespace
