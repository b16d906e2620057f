' Reads an XML catalogue of SNVT definitions (Snvts.xml in the folder given to the constructor)
' and derives type information from it: the list of numeric IDs, byte sizes, scaling factors, enum
' states and struct fields. The constructor loads the catalogue into oDoc once, and most lookups
' find an entry by selecting the child element named "SNVT_" followed by the ID under the document
' root. NVO compatibility and per-pair factors come from a second table, which is reloaded on
' every call. Its path is chosen by SetNVOTableFileName, which relies on SetNVOTablesPaths having
' been called first. BuildList must run before SNVTs or SNVTsList return anything other than
' Nothing.
Imports System.Xml
Imports System.IO
Imports System.Convert
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Types
Partial Public Class TypeBuilder
    ''' <summary>
    ''' pIsSNVTNode compares this against the text before the first underscore of an element name,
    ''' while lookups build names as "SNVT_" plus an ID.
    ''' </summary>
    Private Const SNVT_PREFIX = "SNVT"

    ''' <summary>
    ''' Of these child element and attribute names, the code here reads Type, Length, Fields, Enums
    ''' and the Factor attribute.
    ''' </summary>
    Private Const XML_ELEM_SNVT_NAME = "Name"
    Private Const XML_ELEM_SNVT_NATIVE_TYPE = "Type"
    Private Const XML_ELEM_SNVT_SIZE = "Length"
    Private Const XML_ELEM_SNVT_UNITS = "Unit"
    Private Const XML_ELEM_SNVT_INVALID_VALUE = "InvalidValue"
    Private Const XML_ELEM_SNVT_MIN_VAL = "Min"
    Private Const XML_ELEM_SNVT_MAX_VAL = "Max"
    Private Const XML_ELEM_SNVT_A_COEF = "A_Coef"
    Private Const XML_ELEM_SNVT_B_COEF = "B_Coef"
    Private Const XML_ELEM_SNVT_C_COEF = "C_Coef"
    Private Const XML_ATT_SNVT_FACTOR = "Factor"
    Private Const XML_ATT_SNVT_N2_REGION = "N2Region"
    Private Const XML_ELEM_SNVT_BACNET_UNIT = "BACnetUnit"
    Private Const XML_ELEM_SNVT_FIELDS = "Fields"
    Private Const XML_ELEM_SNVT_ENUMS = "Enums"
    Private Const XML_ELEM_SNVT_MEASUREMENT = "Measure"
    Private Const XML_ELEM_SNVT_DEFAULT_VALUE = "DefaultValue"

    ''' <summary>
    ''' These are the possible texts of an entry's Type element. pNativeType maps them to
    ''' eNativeType, and pGetSize gives Enum and Struct special handling.
    ''' </summary>
    Private Const TYPE_ENUM = "Enum"
    Private Const TYPE_STRUCT = "Struct"
    Private Const TYPE_UNSIGNED_NUMERIC = "UnsignedNumeric"
    Private Const TYPE_SIGNED_NUMERIC = "SignedNumeric"
    Private Const TYPE_FLOAT = "Float"
    Private Const TYPE_BITFIELD = "Bitfield"
    Private Const TYPE_TEXTUAL = "Textual"
    Private Const TYPE_USER = "User"

    Private Const SNVT_FILE = "Snvts.xml"
    ''' <summary>
    ''' SetNVOTableFileName picks the MC table only for exactly this device name; every other name
    ''' gets the OEM table.
    ''' </summary>
    Private Const FX16_DEVICE_NAME As String = "FX16DOx"
    Private Const FX16_NVO_TABLE As String = "DBMCTable.xml"
    Private Const NVO_TABLE As String = "DBOEMTable.xml"
    Private Const INDEX_INV_VAL = 0
    Private Const INDEX_DEF_VAL = 1
    Private Const INDEX_MIN_VAL = 2
    Private Const INDEX_MAX_VAL = 3

    ''' <summary>
    ''' Holds the comma-separated IDs built by BuildList, for example "3,7".
    ''' </summary>
    Private msSNVTs As String
    Private msPath As String
    Private msFileName As String
    Private msNVOTableFileName As String
    ''' <summary>
    ''' Holds the same IDs as msSNVTs, as separate strings in document order.
    ''' </summary>
    Private moSNVTsList As ArrayList
    Private moVarTypes As VariableTypes
    Private oDoc As XmlDocument
    Private msOemTablePath As String
    Private msMcTablePath As String

    ''' <summary>
    ''' Loads Snvts.xml immediately, so a missing or malformed file makes construction throw.
    ''' Clearing XmlResolver stops external DTDs and entities from being fetched.
    ''' </summary>
    Public Sub New(ByVal sPath As String)
        msPath = sPath
        msFileName = Path.Combine(sPath, SNVT_FILE)
        oDoc = New XmlDocument
        oDoc.XmlResolver = Nothing
        oDoc.Load(msFileName)
        moVarTypes = New VariableTypes
    End Sub

    ''' <summary>
    ''' Call this before SetNVOTableFileName, which combines these folders with the table file
    ''' names.
    ''' </summary>
    Public Sub SetNVOTablesPaths(ByVal oemTablePath As String, ByVal mcTablePath As String)
        msOemTablePath = oemTablePath
        msMcTablePath = mcTablePath
    End Sub

    ''' <summary>
    ''' Sets the table that BuildNVOCompatibleList and GetFactor(nvoID, objID) load. If it has not
    ''' been called, those methods load from a Nothing path.
    ''' </summary>
    Public Sub SetNVOTableFileName(ByVal deviceName As String)

        If deviceName = FX16_DEVICE_NAME Then
            msNVOTableFileName = Path.Combine(msMcTablePath, FX16_NVO_TABLE)
        Else
            msNVOTableFileName = Path.Combine(msOemTablePath, NVO_TABLE)
        End If

    End Sub

    Public ReadOnly Property SNVTs() As String
        Get
            Return msSNVTs
        End Get
    End Property

    Public ReadOnly Property SNVTsList() As ArrayList
        Get
            Return moSNVTsList
        End Get
    End Property

    ''' <summary>
    ''' Streams the file with a forward-only reader instead of querying oDoc. Every element whose
    ''' name starts with "SNVT_" adds its numeric suffix, and a non-numeric suffix adds "-1" through
    ''' pGetIndex.
    ''' </summary>
    Public Sub BuildList()
        Dim oStrBld As Text.StringBuilder
        oStrBld = New Text.StringBuilder
        Dim sTemp As String
        Dim ID As Integer
        Dim index As Integer
        moSNVTsList = New ArrayList
        Dim oTxtreader As XmlTextReader
        Dim bRead As Boolean
        oTxtreader = New XmlTextReader(msFileName)
        oTxtreader.XmlResolver = Nothing
        bRead = oTxtreader.Read
        While bRead
            Select Case oTxtreader.NodeType
                Case XmlNodeType.Element
                    sTemp = oTxtreader.Name
                    If pIsSNVTNode(sTemp) Then
                        ID = pGetIndex(sTemp)
                        sTemp = ID.ToString
                        oStrBld.Append(sTemp & ",")
                        moSNVTsList.Add(sTemp)
                        ' Skip moves past the element's whole subtree, so nested SNVT_ elements
                        ' inside an entry are not counted. It leaves the reader on the following
                        ' node, which is why Continue While bypasses the Read below; otherwise
                        ' that node would be lost.
                        oTxtreader.Skip()
                        bRead = Not oTxtreader.EOF
                        Continue While
                    End If
            End Select
            bRead = oTxtreader.Read
        End While

        ' Remove the last comma for the String
        index = oStrBld.Length
        ' Drops the trailing comma, so "3,7," becomes "3,7". If no SNVT element was found, the
        ' builder is empty, the start index is -1 and Remove throws.
        oStrBld.Remove(index - 1, 1)
        ' now copy the StringBuilder into the SNVTList
        msSNVTs = oStrBld.ToString

        oTxtreader.Close()
    End Sub

    Public Function Build(ByVal iID As Integer) As VariableType
        ' Converts the integer to its string form and delegates to the Build overload that takes a
        ' string ID.
        Build = Build(CStr(iID))
    End Function

    Public Function BuildHwEnumType(ByVal node As XmlNode, ByVal hwEnumType As eHwEnumType) As EnumType
        Dim hwEnum As EnumType
        ' States come from the hardware-enum overload of pBuildEnums. The result carries the node
        ' name, "NoSNVT" and factor 0.
        Dim states As States = pBuildEnums(node, hwEnumType)
        hwEnum = New EnumType(node.Name, "NoSNVT", 0, states)
        BuildHwEnumType = hwEnum
    End Function

    Public Function BuildAttEnumType(ByVal attNode As XmlNode, ByVal id As String) As EnumType
        Dim attEnum As EnumType
        Dim factor As Byte
        Dim states As States = pBuildAttributeStates(attNode)
        ' When id is Nothing, factor keeps its default of 0; otherwise it is read from the
        ' catalogue entry for id.
        If Not id Is Nothing Then
            factor = GetFactor(id)
        End If
        attEnum = New EnumType(attNode.Name, "NoSNVT", factor, states)
        BuildAttEnumType = attEnum
    End Function

    ''' <summary>
    ''' Returns the IDs of every top-level SNVT_ element in the NVO table that has a direct SNVT_
    ''' child whose suffix equals iD. For example, &lt;SNVT_5&gt;&lt;SNVT_12/&gt;&lt;/SNVT_5&gt;
    ''' with iD "12" yields "5". The match compares string forms, so "012" would not match. When iD
    ''' is Nothing, nothing is assigned and the function returns Nothing.
    ''' </summary>
    Public Function BuildNVOCompatibleList(ByVal iD As String) As VariableTypeIDs
        Dim nodeList As XmlNodeList
        Dim node As XmlNode
        Dim curNode As XmlNode
        Dim element As XmlElement
        Dim objID As Integer
        Dim nvoID As Integer
        Dim nvoDoc As XmlDocument = New XmlDocument
        Dim nvoCompatibles As VariableTypeIDs = New VariableTypeIDs
        If iD Is Nothing Then
            ' assert
        Else
            nvoDoc.XmlResolver = Nothing
            nvoDoc.Load(msNVOTableFileName)
            element = nvoDoc.DocumentElement
            For Each node In element.ChildNodes
                ' Top-level comments are skipped here. Inner comment nodes are filtered out by
                ' pIsSNVTNode, because "#comment" has no underscore.
                If Not node.NodeType = XmlNodeType.Comment Then
                    For Each curNode In node.ChildNodes
                        If pIsSNVTNode(curNode.Name) Then
                            objID = pGetIndex(curNode.Name)
                            If objID.ToString = iD Then
                                nvoID = pGetIndex(node.Name)
                                nvoCompatibles.Add(nvoID.ToString)
                            End If
                        End If
                    Next
                End If
            Next
            BuildNVOCompatibleList = nvoCompatibles
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the Type text is exactly "Struct". If the entry or its Type element
    ''' is absent, the access throws NullReferenceException.
    ''' </summary>
    Public Function IsStruct(ByVal id As String) As Boolean
        Dim element As XmlElement
        element = oDoc.DocumentElement
        Dim snvtNode As XmlNode
        snvtNode = element.SelectSingleNode("SNVT_" & id)
        Dim nativeTypeNode As XmlNode
        Dim sType As String
        nativeTypeNode = snvtNode.SelectSingleNode(XML_ELEM_SNVT_NATIVE_TYPE)
        sType = nativeTypeNode.FirstChild.Value
        If sType = TYPE_STRUCT Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetSize(ByVal id As String) As Short
        Dim element As XmlElement
        element = oDoc.DocumentElement
        Return pGetSize(element, id)
    End Function

    ''' <summary>
    ''' The Factor attribute's text is converted implicitly to Byte, so it must be an integer from 0
    ''' to 255. A missing entry or attribute throws.
    ''' </summary>
    Public Function GetFactor(ByVal id As String) As Byte
        Dim element As XmlElement
        element = oDoc.DocumentElement
        Dim snvtNode As XmlNode
        snvtNode = element.SelectSingleNode("SNVT_" & id)
        Dim factorAtt As XmlNode
        factorAtt = snvtNode.Attributes.GetNamedItem(XML_ATT_SNVT_FACTOR)
        Return factorAtt.FirstChild.Value
    End Function

    ''' <summary>
    ''' Reads the text at SNVT_nvoID/SNVT_objID in the NVO table and converts it to Byte. If either
    ''' element is absent, it shows a message box and returns 0, so callers cannot tell "not found"
    ''' apart from a stored 0.
    ''' </summary>
    Public Function GetFactor(ByVal nvoID As String, ByVal objID As String) As Byte
        Dim element As XmlElement
        Dim nvoDoc As XmlDocument = New XmlDocument
        Dim valueNode As XmlNode
        nvoDoc.XmlResolver = Nothing
        nvoDoc.Load(msNVOTableFileName)
        element = nvoDoc.DocumentElement
        Dim nvoNode As XmlNode
        nvoNode = element.SelectSingleNode("SNVT_" & nvoID)
        If Not nvoNode Is Nothing Then
            valueNode = nvoNode.SelectSingleNode("SNVT_" & objID)
            If Not valueNode Is Nothing Then
                Return valueNode.FirstChild.Value
            End If
        End If
        MsgBox("TypeBuilder_GetFactor combination nvo-obj " & nvoID & "-" & objID & " not found")
        Return 0
    End Function

    ''' <summary>
    ''' A Length element takes priority. Without one, Enum counts as 1 byte, and Struct is the sum
    ''' of its fields, each field's text naming another catalogue ID that is sized recursively. For
    ''' example, fields whose entries have Length 2 and 1 give 3. Any other type without Length
    ''' shows a message and returns 0.
    ''' </summary>
    Private Function pGetSize(ByVal el As XmlElement, ByVal id As String) As Short
        Dim element As XmlElement
        element = el
        Dim snvtNode As XmlNode
        snvtNode = element.SelectSingleNode("SNVT_" & id)
        Dim sizeNode As XmlNode
        Dim sType As String
        Dim fieldsNode As XmlNode
        Dim subElemNode As XmlNode
        Dim len As Short
        sizeNode = snvtNode.SelectSingleNode(XML_ELEM_SNVT_SIZE)
        If Not sizeNode Is Nothing Then
            len = sizeNode.FirstChild.Value
        Else
            sType = snvtNode.SelectSingleNode(XML_ELEM_SNVT_NATIVE_TYPE).FirstChild.Value
            If sType = TYPE_ENUM Then
                len = 1
            ElseIf sType = TYPE_STRUCT Then
                fieldsNode = snvtNode.SelectSingleNode(XML_ELEM_SNVT_FIELDS)
                For Each subElemNode In fieldsNode.ChildNodes
                    len += pGetSize(element, subElemNode.FirstChild.Value)
                Next
            Else
                MsgBox("TypeBuilder_GetSize: size unknown for " & id)
            End If
        End If
        Return len
    End Function

    ''' <summary>
    ''' Each child of the Enums element becomes a State named after the child, with the child's text
    ''' converted to Byte (0 to 255). If several Enums children exist, only the last one's states
    ''' are returned; if there are none, the result is Nothing.
    ''' </summary>
    Private Function pBuildEnums(ByVal oSnvtNode As XmlNode) As States
        Dim enumNode As XmlNode
        Dim node As XmlNode
        Dim eValue As Byte
        Dim oState As State
        Dim eString As String
        Dim oStates As States
        For Each enumNode In oSnvtNode.ChildNodes
            If enumNode.Name = XML_ELEM_SNVT_ENUMS Then
                oStates = New States
                For Each node In enumNode.ChildNodes
                    eString = node.Name
                    eValue = node.FirstChild.Value
                    oState = New State(eString, eValue)
                    oStates.Add(oState)
                Next
            End If
        Next
        Return oStates
    End Function

    ''' <summary>
    ''' For codes 0 and 4, a value may carry a suffix after a colon. Codes 1, 2, 3, 5, 6 and 7 parse
    ''' the whole text, and any other code returns an empty States.
    ''' </summary>
    Private Function pBuildEnums(ByVal node As XmlNode, ByVal hwEnumType As eHwEnumType) As States
        Dim value As Short
        Dim valueString As String
        Dim numString As String
        Dim stateString As String
        Dim state As State
        Dim states As States = New States
        Select Case hwEnumType
            Case 0, 4
                For Each subElem As XmlNode In node.ChildNodes
                    If TypeOf subElem Is XmlElement Then
                        stateString = subElem.Name
                        valueString = subElem.FirstChild.Value
                        ' Only the text before the first colon is parsed, so "3:On" becomes 3;
                        ' text without a colon is used whole.
                        If InStr(valueString, ":") > 0 Then
                            numString = Mid(valueString, 1, InStr(valueString, ":") - 1)
                        Else
                            numString = valueString
                        End If
                        value = numString
                        state = New State(stateString, value)
                        states.Add(state)
                    End If
                Next
            Case 1, 2, 5, 7
                pFillUpStates(states, node)
            Case 3, 6
                pFillUpStates(states, node)
        End Select
        Return states
    End Function

    ''' <summary>
    ''' Appends to the caller's States in place. Non-element children such as comments and
    ''' whitespace are skipped, and each element's text must convert to Short.
    ''' </summary>
    Private Sub pFillUpStates(ByVal states As States, ByVal node As XmlNode)
        Dim stateString As String
        Dim value As Short
        Dim state As State
        For Each subElem As XmlNode In node.ChildNodes
            If TypeOf subElem Is XmlElement Then
                stateString = subElem.Name
                value = subElem.FirstChild.Value
                state = New State(stateString, value)
                states.Add(state)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each field element's text is a catalogue ID, whose Type and Length select the field's native
    ''' type; Struct fields recurse into the referenced entry. The size variable keeps its value
    ''' across iterations, so a field whose entry lacks Length is classified with the previous
    ''' field's size (0 for the first). The result is Nothing when there is no Fields child.
    ''' </summary>
    Private Function pBuildFields(ByVal doc As XmlDocument, ByVal snvtNode As XmlNode) As Fields
        Dim fieldsNode As XmlNode
        Dim subFields As Fields
        Dim fields As Fields
        Dim fieldNode As XmlNode
        Dim snvtFieldNode As XmlNode
        Dim field As Field
        Dim fieldName As String
        Dim fieldType As String
        Dim size As Short
        Dim nativeType As eNativeType
        For Each fieldsNode In snvtNode.ChildNodes
            If fieldsNode.Name = XML_ELEM_SNVT_FIELDS Then
                fields = New Fields
                For Each fieldNode In fieldsNode.ChildNodes
                    If fieldNode.NodeType = XmlNodeType.Element Then
                        fieldName = fieldNode.Name
                        fieldType = fieldNode.FirstChild.Value
                        snvtFieldNode = doc.DocumentElement.SelectSingleNode("SNVT_" & fieldType)
                        If Not snvtFieldNode.SelectSingleNode(XML_ELEM_SNVT_SIZE) Is Nothing Then
                            size = snvtFieldNode.SelectSingleNode(XML_ELEM_SNVT_SIZE).FirstChild.Value
                        End If
                        nativeType = pNativeType(snvtFieldNode.SelectSingleNode(XML_ELEM_SNVT_NATIVE_TYPE).FirstChild.Value, size)
                        If nativeType = eNativeType.Struct Then
                            subFields = pBuildFields(doc, snvtFieldNode)
                            field = New Field(fieldName, fieldType, nativeType, subFields)
                        Else
                            field = New Field(fieldName, fieldType, nativeType)
                        End If
                        fields.Add(field)
                    End If
                Next
            End If
        Next
        Return fields
    End Function

    ''' <summary>
    ''' Parses the text after the first underscore, so "SNVT_105" gives 105. No underscore, or a
    ''' suffix CInt rejects such as "1_2", gives -1.
    ''' </summary>
    Private Function pGetIndex(ByVal Temp As String) As Integer
        Dim iPtr As Integer
        Dim sTemp As String
        Dim ID As Integer
        iPtr = Temp.IndexOf("_")
        If iPtr <> -1 Then
            sTemp = Temp.Substring(iPtr + 1)
            Try
                ID = CInt(sTemp)
            Catch ex As Exception
                ID = -1
            End Try
        Else
            ID = -1
        End If

        Return ID

    End Function

    ''' <summary>
    ''' True when the text before the first underscore is exactly "SNVT". "SNVT_abc" passes, while
    ''' "snvt_1" and "SNVTx_1" do not.
    ''' </summary>
    Private Function pIsSNVTNode(ByVal sTemp As String) As Boolean
        Dim bReturn As Boolean
        bReturn = False
        Dim i As Integer
        Dim sTemp1 As String
        i = sTemp.IndexOf("_")
        If i <> -1 Then
            sTemp1 = sTemp.Substring(0, i)
            If sTemp1 = SNVT_PREFIX Then
                bReturn = True
            End If
        End If
        pIsSNVTNode = bReturn
    End Function

    ''' <summary>
    ''' Float becomes ShortFloat only for size 2 and Float for any other size, and Bitfield accepts
    ''' sizes 1, 2 and 4. Numeric sizes other than 1 or 2 leave nType at the enum's default value.
    ''' </summary>
    Private Function pNativeType(ByVal nativeType As String, ByVal size As Short) As eNativeType
        Dim nType As eNativeType
        Select Case nativeType
            Case TYPE_UNSIGNED_NUMERIC
                If size = 1 Then
                    nType = eNativeType.UN1
                ElseIf size = 2 Then
                    nType = eNativeType.UN2
                Else
                    ' assert
                End If
            Case TYPE_SIGNED_NUMERIC
                If size = 1 Then
                    nType = eNativeType.SN1
                ElseIf size = 2 Then
                    nType = eNativeType.SN2
                Else
                    ' assert
                End If
            Case TYPE_FLOAT
                If size = 2 Then
                    nType = eNativeType.ShortFloat
                Else
                    nType = eNativeType.Float
                End If
            Case TYPE_BITFIELD
                If size = 1 Then
                    nType = eNativeType.BF1
                ElseIf size = 2 Then
                    nType = eNativeType.BF2
                ElseIf size = 4 Then
                    nType = eNativeType.BF4
                Else
                    nType = eNativeType.Invalid
                End If
            Case TYPE_ENUM
                nType = eNativeType.Enumeration
            Case TYPE_STRUCT
                nType = eNativeType.Struct
            Case TYPE_TEXTUAL
                nType = eNativeType.Textual
            Case TYPE_USER
                nType = eNativeType.User
            Case Else
                nType = eNativeType.Invalid
        End Select
        Return nType
    End Function

    ''' <summary>
    ''' Lists the combinations of optional invalid, default, min and max values an entry can have.
    ''' </summary>
    Private Enum eExistValues
        eInvalid
        eDefault
        eMinMax
        eMinMaxInvalid
        eMinMaxDefault
        eMinMaxInvalidDefault
        eNoValues
    End Enum

    ''' <summary>
    ''' Packs the mask into a byte, with bit i weighted 2^i: bit 0 is invalid, bit 1 default, bit 2
    ''' max and bit 3 min. Bits 2 and 3 give 12 (eMinMax), and adding bit 0 gives 13
    ''' (eMinMaxInvalid). Any other value shows a message and returns the default, eInvalid.
    ''' </summary>
    Private Function pExistValues(ByVal aMask As BitArray) As eExistValues
        Dim value As Byte
        Dim iInvalid As Byte
        Dim iDefault As Byte
        Dim iMin As Byte
        Dim iMax As Byte
        Dim powOf2 As Byte() = {1, 2, 4, 8, 16, 32, 64, 128}
        Dim i As Integer
        iMax = powOf2(2)
        iMin = powOf2(3)
        iInvalid = powOf2(0)
        iDefault = powOf2(1)
        For i = 0 To aMask.Count - 1
            value = value + ToByte(aMask(i)) * powOf2(i)
        Next
        Select Case value
            Case 0
                pExistValues = eExistValues.eNoValues
            Case iMin + iMax
                pExistValues = eExistValues.eMinMax
            Case iMin + iMax + iInvalid
                pExistValues = eExistValues.eMinMaxInvalid
            Case Else
                MsgBox("TypeBuilder: pExistValues: combination not managed")
        End Select
    End Function

    ''' <summary>
    ''' Looks for a child element with the same name as attNode. Each of that child's children
    ''' becomes an AttributeState whose value is its text as Short, whose factor is GetFactor using
    ''' that same text as a catalogue ID, and whose index counts 0, 1, 2 in document order. Without
    ''' that child, the result is Nothing.
    ''' </summary>
    Private Function pBuildAttributeStates(ByVal attNode As XmlNode) As States
        Dim node As XmlNode
        Dim stateNode As XmlNode
        Dim state As State
        Dim stateString As String
        Dim value As Short
        Dim factor As Byte
        Dim index As Byte = 0
        Dim states As States
        stateNode = attNode.SelectSingleNode(attNode.Name)
        If Not stateNode Is Nothing Then
            states = New States
            For Each node In stateNode.ChildNodes
                stateString = node.Name
                value = node.FirstChild.Value
                factor = GetFactor(node.FirstChild.Value)
                state = New AttributeState(stateString, value, factor, index)
                states.Add(state)
                index += 1
            Next
        End If
        Return states
    End Function

End Class
End Namespace
