' Builds a PLC object from a template object and an XML element that describes its PLC extensions,
' returning a new PLC-specific clone. Update drives the flow: it marks displayable outputs on the
' template, reads the environment code to choose ladder, IL or finite-state-machine handling,
' clones the object with pClonePlc and its profile with pClonePlcProfile, then loads either source
' text or the FSM structure, and finally applies user name, key, item keys and attribute values.
' The FSM path builds every state before any link, because links look up their origin and
' destination in the state collection. Several readers walk numbered child elements (G0, C0, B5)
' and use the number as an array index.
Imports JALBERIO.FX.Objects.PLCCompiler
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' Relies on members inherited from NativeObjectFactory: moTypeBuilder and the constants
    ''' XML_ATT_OUT_DISPLAYABLE, XML_ELEM_OBJ_USERNAME and XML_ELEM_OBJ_ATTS are not declared in
    ''' this class.
    ''' </summary>
    Friend Class PLCObjectFactory
        Inherits NativeObjectFactory

#Region "PRIVATE CONSTANTS"
#Region "PLC OBJECT SECTION"
        ''' <summary>
        ''' Element names expected directly under the PLC_Extensions child of the object element.
        ''' </summary>
        Private Const XML_ELEM_OBJ_PLC_EXT As String = "PLC_Extensions"
        Private Const XML_ELEM_OBJ_PLC_ENV As String = "Environment"
        Private Const XML_ELEM_OBJ_PLC_TEXTDATA As String = "TextData"
        Private Const XML_ELEM_OBJ_PLC_INPUTS As String = "Inputs"
        Private Const XML_ELEM_OBJ_PLC_OUTPUTS As String = "Outputs"
        Private Const XML_ELEM_OBJ_PLC_INTERNALS As String = "Internals"

        ''' <summary>
        ''' Element names read inside each per-item node under Inputs, Outputs or Internals; the bit
        ''' Alias at the next-but-three line is read inside each bit node instead.
        ''' </summary>
        Private Const XML_ELEM_PLC_ITEM_ALIAS As String = "Alias"
        Private Const XML_ELEM_PLC_ITEM_SNVT As String = "SNVTType"
        Private Const XML_ELEM_PLC_ITEM_CONN_TYPE As String = "ConnectionType"
        Private Const XML_ELEM_PLC_ITEM_BITS As String = "Bits"
        Private Const XML_ELEM_PLC_ITEM_BIT_ALIAS As String = "Alias"
        Private Const XML_ELEM_PLC_ITEM_VAR_TYPE As String = "VarType"
        Private Const XML_ELEM_PLC_ITEM_VALUE As String = "Value"
#End Region

#Region "PLC_FSM"
        'FSM Name
        Private Const XML_ELEM_PLC_FSM_STATES As String = "States"
        Private Const XML_ELEM_PLC_FSM_LINKS As String = "Links"
        ''' <summary>
        ''' Holds the same text as XML_ELEM_FSM_GENERAL_CODE, which is the constant
        ''' pBuildFSMStructure actually uses.
        ''' </summary>
        Private Const XML_ELEM_PLC_FSM_GEN_CODE As String = "GeneralCode"

        'State
        Private Const XML_ELEM_FSM_STATE_NAME As String = "Name"
        Private Const XML_ELEM_FSM_STATE_DESC As String = "Description"
        Private Const XML_ELEM_FSM_STATE_CODE_POS As String = "UserCodePosition"
        Private Const XML_ELEM_FSM_STATE_OUT_CONFIG As String = "Output_Configuration"
        Private Const XML_ELEM_FSM_STATE_CODE As String = "State_Code"

        'Output
        Private Const XML_ELEM_FSM_OUTPUT_KEY As String = "Key"
        Private Const XML_ELEM_FSM_OUTPUT_TYPE As String = "Type"
        Private Const XML_ELEM_FSM_OUTPUT_VALUE As String = "Value"

        'Link
        Private Const XML_ELEM_FSM_LINK_NAME As String = "Name"
        Private Const XML_ELEM_FSM_LINK_ORIGIN As String = "Origin"
        Private Const XML_ELEM_FSM_LINK_DESTINATION As String = "Destination"
        Private Const XML_ELEM_FSM_LINK_PRIORITY As String = "Priority"
        Private Const XML_ELEM_FSM_LINK_CONDITION As String = "Condition"
        Private Const XML_ELEM_FSM_LINK_ELEM_NAME As String = "Name"
        Private Const XML_ELEM_FSM_LINK_ELEM_TYPE As String = "Type"

        Private Const XML_ELEM_FSM_GENERAL_CODE As String = "GeneralCode"
        Private Const XML_ELEM_FSM_CODE_LABEL As String = "Label"
#End Region
#End Region

#Region "CONSTRUCTOR"
        ''' <summary>
        ''' Both constructors pass their arguments to the base unchanged; the type builder given to
        ''' the second one is what pUpdatePlcItem later reaches through moTypeBuilder.
        ''' </summary>
        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub

        Public Sub New(ByVal path As String, ByVal typeBuilder As TypeBuilderEx)
            MyBase.New(path, typeBuilder)
        End Sub
#End Region

#Region "PROTECTED METHODS"
        ''' <summary>
        ''' Returns a new PLCObject, or PLC_FSM for the FSM environment, not the template. It also
        ''' changes the template, since outputs flagged in the XML are set Displayable on it. The
        ''' element must contain PLC_Extensions, the user-name element and the attributes element,
        ''' and each element read here must have a text child.
        ''' </summary>
        Public Overrides Function Update(ByVal templateObj As AppObject, ByVal el As System.Xml.XmlElement) As AppObject
            'Checks the displayable attributes to outputs
            For Each node As Xml.XmlNode In el.ChildNodes
                If node.NodeType <> Xml.XmlNodeType.Comment Then
                    Select Case node.Name
                        Case XML_ELEM_OBJ_PLC_OUTPUTS
                            Dim oOutputsNode As Xml.XmlNode = node
                            Dim oOutput As Output

                            For Each outputNode As Xml.XmlNode In oOutputsNode.ChildNodes()
                                ' The output is found on the template by the XML element name.
                                ' Setting the flag on the template before cloning matters, because
                                ' pClonePlcProfile copies outputItem.Displayable into each
                                ' PLCOutput. The attribute only has to be present: its value is
                                ' never read, and the flag is never cleared here.
                                oOutput = CType(templateObj.Outputs, Outputs).Item(outputNode.Name)
                                If Not outputNode.Attributes(XML_ATT_OUT_DISPLAYABLE) Is Nothing Then
                                    oOutput.Displayable = True
                                End If
                            Next
                    End Select
                End If
            Next

            ' PLC_Extensions is dereferenced without a check on the next lines, so it must be
            ' present.
            Dim oExtsNode As Xml.XmlNode = el.SelectSingleNode(XML_ELEM_OBJ_PLC_EXT)
            Dim plcType As ePLCType

            'Get or set the target PLC environment
            If Not oExtsNode.SelectSingleNode(XML_ELEM_OBJ_PLC_ENV) Is Nothing Then
                ' The Environment text "1", "2" or "3" maps to ladder, IL or FSM through
                ' pGetPLCType. Any other text gives the enum's default value.
                plcType = pGetPLCType(oExtsNode.SelectSingleNode(XML_ELEM_OBJ_PLC_ENV).FirstChild.Value)
            Else
                plcType = ePLCType.PLC_NONE
            End If

            'Create obj and set the essential attributes
            Dim oPlcObj As PLCObject = pClonePlc(templateObj, plcType)

            ' Any of these three may be Nothing; pClonePlcProfile checks each one before use.
            Dim oInpsNode As Xml.XmlNode = oExtsNode.SelectSingleNode(XML_ELEM_OBJ_PLC_INPUTS)
            Dim oOutsNode As Xml.XmlNode = oExtsNode.SelectSingleNode(XML_ELEM_OBJ_PLC_OUTPUTS)
            Dim oIntVarsNode As Xml.XmlNode = oExtsNode.SelectSingleNode(XML_ELEM_OBJ_PLC_INTERNALS)

            'Clone Profile
            pClonePlcProfile(oPlcObj, templateObj.Profile, oInpsNode, oOutsNode, oIntVarsNode)

            Select Case plcType
                'Load source code in XML
                Case ePLCType.PLC_Ladder, ePLCType.PLC_IL
                    ' Ladder and IL programs are kept as a single text block taken from TextData.
                    oPlcObj.SetSrcCode(oExtsNode.SelectSingleNode(XML_ELEM_OBJ_PLC_TEXTDATA).FirstChild.Value)

                Case ePLCType.PLC_FSM
                    pBuildFSMStructure(oPlcObj, oExtsNode)

                Case ePLCType.PLC_NONE
                    ' For PLC_NONE only a message box is shown, and the object is still completed
                    ' and returned without source code. Any other plcType value loads nothing in
                    ' this Select.
                    MsgBox("ObjectBuilder, PLCObjectFactory_Update: Type Ladder not managed!")
            End Select

            'Set minimal attributes
            oPlcObj.UserName = el.SelectSingleNode(XML_ELEM_OBJ_USERNAME).FirstChild.Value

            'load key if present
            Dim keyNode As Xml.XmlNode
            ' Key is optional; when it is absent, the object keeps the key it was constructed
            ' with.
            keyNode = el.SelectSingleNode("Key")
            If Not keyNode Is Nothing Then
                oPlcObj.Key = keyNode.FirstChild.Value
            End If

            'Set minimal item keys
            ObjectFactory.SetObjectItemKeys(oPlcObj)

            'Set object attributes
            Dim oAttsNode As Xml.XmlNode = el.SelectSingleNode(XML_ELEM_OBJ_ATTS)
            ' Each child of the attributes element is matched by element name against the cloned
            ' profile's attributes, and its text becomes that attribute's value.
            For Each subNode As Xml.XmlNode In oAttsNode.ChildNodes
                Dim oAtt As Attribute = CType(oPlcObj.Profile.Attributes, Attributes).Item(subNode.Name)
                oAtt.SetValue(subNode.FirstChild.Value)
            Next

            Return oPlcObj
        End Function

        ''' <summary>
        ''' Creates a fresh object carrying the template's name, description, icon, SwID, category
        ''' and FwID. The FwDimension is rebuilt from CDB, DDB and SDB so the clone holds its own
        ''' instance. Case Else matches IL and Ladder, so PLC_NONE also yields a plain PLCObject.
        ''' </summary>
        Private Function pClonePlc(ByVal tempObj As NativeObject, ByVal type As ePLCType) As PLCObject
            Dim objFWDim As JALBERIO.FX.Common.FwDimension

            Dim plc As PLCObject = Nothing

            Dim oDim As JALBERIO.FX.Common.FwDimension = tempObj.FWDimension
            objFWDim = New JALBERIO.FX.Common.FwDimension(oDim.CDB, oDim.DDB, oDim.SDB)

            Select Case type
                Case ePLCType.PLC_IL, ePLCType.PLC_Ladder
                    plc = New PLCObject(tempObj.Name, tempObj.Description, tempObj.ObjIcon, tempObj.SwID, tempObj.Category, objFWDim, tempObj.FwID)

                Case ePLCType.PLC_FSM
                    plc = New PLC_FSM(tempObj.Name, tempObj.Description, tempObj.ObjIcon, tempObj.SwID, tempObj.Category, objFWDim, tempObj.FwID)

                Case Else
                    plc = New PLCObject(tempObj.Name, tempObj.Description, tempObj.ObjIcon, tempObj.SwID, tempObj.Category, objFWDim, tempObj.FwID)
            End Select

            Return plc
        End Function

        ''' <summary>
        ''' Builds new Inputs, Outputs and Attributes collections from the template profile and
        ''' overlays the per-item XML on them. It then attaches them as a new profile and, when an
        ''' Internals element exists, loads the internal variables.
        ''' </summary>
        Private Sub pClonePlcProfile(ByVal oPlcObject As PLCObject, ByVal profile As ObjectProfile, ByVal oInpsNode As Xml.XmlNode, ByVal oOutsNode As Xml.XmlNode, ByVal oIntVarsNode As Xml.XmlNode)
            Dim oIns As New Inputs
            Dim oOuts As New Outputs
            Dim oAtts As New Attributes
            Dim oInpNode As Xml.XmlNode
            Dim oOutNode As Xml.XmlNode

            Dim oPLCInput As PLCInput
            Dim oPLCOutput As PLCOutput
            Dim objFWInfo As FWInfo
            Dim oPlcProfile As ObjectProfile
            Dim objSelStateAtt As StandardAttribute

            'Clone inputs
            For Each inputItem As Input In profile.Inputs
                ' Each cloned item gets its own FWInfo copy, so firmware data is never shared with
                ' the template item.
                objFWInfo = pCloneFWInfo(inputItem)

                oPLCInput = New PLCInput(inputItem.Name, inputItem.IsVisible, inputItem.CompatibleList.ToString, inputItem.Mandatory, objFWInfo)
                ' The index is copied separately because the constructor does not take it.
                oPLCInput.SetIndex(inputItem.Index)

                If Not oInpsNode Is Nothing Then
                    ' The item's name is used as the element name; for example, input "In1" is
                    ' matched with Inputs/In1. Items without a matching node are left as
                    ' constructed and get no alias, type, connection type or bits.
                    oInpNode = oInpsNode.SelectSingleNode((oPLCInput).Name)

                    If Not oInpNode Is Nothing Then
                        pUpdatePlcItem(oPLCInput, oInpNode)
                    End If
                End If

                oIns.Add(oPLCInput)
            Next

            'Clone outputs
            For Each outputItem As Output In profile.Outputs
                objFWInfo = pCloneFWInfo(outputItem)

                oPLCOutput = New PLCOutput(outputItem.Name, outputItem.Type, outputItem.IsVisible, objFWInfo, outputItem.Internal, outputItem.DisplayWritable)
                ' This copies the Displayable flag that Update may have just set on the template
                ' output.
                oPLCOutput.Displayable = outputItem.Displayable
                oPLCOutput.SetIndex(outputItem.Index)

                If Not oOutsNode Is Nothing Then
                    oOutNode = oOutsNode.SelectSingleNode(oPLCOutput.Name)

                    If Not oOutNode Is Nothing Then
                        pUpdatePlcItem(oPLCOutput, oOutNode)
                    End If
                End If

                oOuts.Add(oPLCOutput)
            Next

            'Clone standard attributes
            For Each att As Attribute In profile.Attributes
                objFWInfo = pCloneFWInfo(att)

                ' Every template attribute is cast to StandardAttribute, and any other kind would
                ' raise an InvalidCastException. The clone receives only name, type, visibility
                ' and FWInfo; values are set later by Update from the XML.
                objSelStateAtt = CType(att, StandardAttribute)
                Dim oAtt As New StandardAttribute(objSelStateAtt.Name, objSelStateAtt.Type, objSelStateAtt.IsVisible, objFWInfo)
                oAtts.Add(oAtt)
            Next

            oPlcProfile = New ObjectProfile(oIns, oOuts, oAtts)

            ' The profile is attached before the internal variables are loaded.
            oPlcObject.AttachProfile(oPlcProfile)

            If Not oIntVarsNode Is Nothing Then
                Dim oPlcIntVarsList As New PLCIntVars
                Dim oPlcIntVar As PLCIntVar = Nothing
                Dim type As eIntVarType
                Dim oBits As PLCBit()

                For Each node As Xml.XmlNode In oIntVarsNode.ChildNodes
                    If node.NodeType = Xml.XmlNodeType.Comment Then Continue For
                    ' The VarType text is converted implicitly to eIntVarType. Constant variables
                    ' also need a Value element with text, and bitfields need a Bits element.
                    type = node.SelectSingleNode(XML_ELEM_PLC_ITEM_VAR_TYPE).FirstChild.Value

                    Select Case type
                        Case eIntVarType.Int_Constant
                            oPlcIntVar = New PLCIntConstVar(node.Name, node.SelectSingleNode(XML_ELEM_PLC_ITEM_VALUE).FirstChild.Value)

                        Case eIntVarType.Int_Bit
                            oPlcIntVar = New PLCIntBitVar(node.Name)

                        Case eIntVarType.Int_Bitfield
                            oBits = pLoadBits(node.SelectSingleNode(XML_ELEM_PLC_ITEM_BITS))
                            oPlcIntVar = New PLCIntBitfieldVar(node.Name, oBits)

                        Case eIntVarType.Int_Byte
                            oPlcIntVar = New PLCIntByteVar(node.Name)
                    End Select

                    oPlcIntVarsList.Add(oPlcIntVar)
                Next

                ' Internal variables are replaced only when an Internals element exists.
                oPlcObject.LoadIntVars(oPlcIntVarsList)
            End If
        End Sub

        ''' <summary>
        ''' Offset is applied after construction because the FWInfo constructor takes only type,
        ''' size and position. The result is a separate instance.
        ''' </summary>
        Private Function pCloneFWInfo(ByVal objItem As ObjectItem) As FWInfo
            Dim oInfo As New FWInfo(objItem.FWInfo.Type, objItem.FWInfo.Size, objItem.FWInfo.Position)
            oInfo.SetOffset(objItem.FWInfo.Offset)

            Return oInfo
        End Function

        ''' <summary>
        ''' Alias and Bits are required: Alias text is read directly, and pLoadBits walks the Bits
        ''' children. SNVTType and ConnectionType are optional. When ConnectionType is missing,
        ''' connType keeps the default value of PLC_Connection_Type, and when SNVTType is missing,
        ''' snvtType stays Nothing.
        ''' </summary>
        Private Sub pUpdatePlcItem(ByVal item As ObjectItem, ByVal itemNode As Xml.XmlNode)
            Dim oPlcInput As PLCInput
            Dim oPlcOutput As PLCOutput
            Dim aliasName As String
            Dim snvtType As String = Nothing
            Dim connType As PLC_Connection_Type
            Dim node As Xml.XmlNode
            Dim oType As JALBERIO.Common.Types.Type

            aliasName = itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_ALIAS).FirstChild.Value

            node = itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_SNVT)
            If Not node Is Nothing Then
                snvtType = node.FirstChild.Value
            End If

            Dim oBits As PLCBit() = pLoadBits(itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_BITS))

            node = itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_CONN_TYPE)
            If Not node Is Nothing Then
                connType = node.FirstChild.Value
            End If

            If TypeOf (item) Is PLCInput Then
                oPlcInput = CType(item, PLCInput)
                oPlcInput.AliasName = aliasName

                ' An input's type is built from the SNVT text.
                oType = moTypeBuilder.Build(snvtType)

                oPlcInput.ConnectionType = connType
                oPlcInput.Type = oType
                oPlcInput.LoadBits(oBits)

            ElseIf TypeOf (item) Is PLCOutput Then
                oPlcOutput = CType(item, PLCOutput)
                oPlcOutput.AliasName = aliasName

                ' An output rebuilds its type from its own TypeID, so SNVTType is ignored for
                ' outputs.
                oType = moTypeBuilder.Build(oPlcOutput.TypeID)

                oPlcOutput.ConnectionType = connType
                oPlcOutput.Type = oType
                oPlcOutput.LoadBits(oBits)
            End If
        End Sub

        ''' <summary>
        ''' Maps the environment code. Any unmatched text, including empty text, reaches End
        ''' Function without a Return, so the function yields the default value of ePLCType.
        ''' </summary>
        Private Function pGetPLCType(ByVal type As String) As ePLCType
            Select Case type
                Case "1"
                    Return ePLCType.PLC_Ladder

                Case "2"
                    Return ePLCType.PLC_IL

                Case "3"
                    Return ePLCType.PLC_FSM

                Case Else

            End Select
        End Function

        ''' <summary>
        ''' Returns an 8-slot array indexed 0 to 7. Mid(name, 2) drops the leading "B", so "B5"
        ''' gives 5 and fills slot 5. Slots that are not named stay Nothing. A number above 7 raises
        ''' an IndexOutOfRangeException, and a non-numeric remainder makes CByte fail. Every child
        ''' must have an Alias element with text.
        ''' </summary>
        Private Function pLoadBits(ByVal node As Xml.XmlNode) As PLCBit()
            Dim oConnBits(7) As PLCBit
            Dim bitNum As Byte
            Dim alias_Renamed As String
            Dim oPlcBit As PLCBit

            For Each bitNode As Xml.XmlNode In node.ChildNodes
                'Every bit is stored with a name "Bx" where x is the bit position
                bitNum = CByte(Mid(bitNode.Name, 2))
                alias_Renamed = bitNode.SelectSingleNode(XML_ELEM_PLC_ITEM_BIT_ALIAS).FirstChild.Value
                oPlcBit = New PLCBit(alias_Renamed)
                oConnBits(bitNum) = oPlcBit
            Next

            Return oConnBits
        End Function

        '********************************************************************************************************
        '----------------------------------------------- 
        '-----------------------------------------------   PLC FINITE STATE MACHINE
        '-----------------------------------------------
        Private Sub pBuildFSMStructure(ByVal plcFSM As PLC_FSM, ByVal plcExtNode As Xml.XmlNode)
            ' States and links are collected into fresh collections and attached to the PLC_FSM
            ' only after both are built.
            Dim objFSMStates As New FSMStates
            Dim objFSMLinks As New FSMLinks

            Dim oStatesNode As Xml.XmlNode = plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_STATES)
            Dim linksNode As Xml.XmlNode = plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_LINKS)
            Dim genCodeNode As Xml.XmlNode = plcExtNode.SelectSingleNode(XML_ELEM_FSM_GENERAL_CODE)

            pBuildFSMItems(oStatesNode, objFSMStates, linksNode, objFSMLinks)

            ' GeneralCode is optional; when it is absent, SetGeneralCode is not called.
            If Not plcExtNode.SelectSingleNode(XML_ELEM_FSM_GENERAL_CODE) Is Nothing Then
                plcFSM.SetGeneralCode(pBuildGeneralCode(plcExtNode.SelectSingleNode(XML_ELEM_FSM_GENERAL_CODE)))
            End If

            plcFSM.SetFSMStates(objFSMStates)
            plcFSM.SetFSMLinks(objFSMLinks)
        End Sub

        ''' <summary>
        ''' States are built before links because pBuildFSMLinks resolves Origin and Destination
        ''' through FSMStates.Item. The early exit on the states' ChildNodes also skips all links.
        ''' </summary>
        Private Sub pBuildFSMItems(ByVal statesNode As Xml.XmlNode, ByVal FSMStates As FSMStates, ByVal linksNode As Xml.XmlNode, ByVal FSMLinks As FSMLinks)
            If statesNode.ChildNodes Is Nothing Then
                Exit Sub
            End If

            For Each stateNode As Xml.XmlNode In statesNode.ChildNodes
                If stateNode.NodeType = Xml.XmlNodeType.Comment Then Continue For
                pBuildFSMStates(FSMStates, stateNode)
            Next

            If linksNode.ChildNodes Is Nothing Then
                Exit Sub
            End If

            For Each linkNode As Xml.XmlNode In linksNode.ChildNodes
                If linkNode.NodeType = Xml.XmlNodeType.Comment Then Continue For
                pBuildFSMLinks(FSMLinks, linkNode, FSMStates)
            Next
        End Sub

        ''' <summary>
        ''' The array is sized to the child count, and elements G0, G1 and so on are read in order
        ''' until a number is missing. For example, G0, G1 and G2 fill aText(0) to aText(2). Reading
        ''' stops at the first gap, leaving later slots Nothing. Zero children give an empty array
        ''' with upper bound -1. Each G element needs a LineCode child with text.
        ''' </summary>
        Private Function pBuildGeneralCode(ByVal generalCodeNode As Xml.XmlNode) As FSMUserCode
            Dim aText(generalCodeNode.ChildNodes.Count - 1) As String
            Dim genCodeLine As Xml.XmlNode
            Dim lineNum As Integer

            genCodeLine = generalCodeNode.SelectSingleNode("G" + lineNum.ToString)

            While Not genCodeLine Is Nothing
                aText(lineNum) = generalCodeNode.SelectSingleNode("G" + lineNum.ToString + "/LineCode").FirstChild.Value
                lineNum += 1

                genCodeLine = generalCodeNode.SelectSingleNode("G" + lineNum.ToString)
            End While

            Return New FSMUserCode(aText)
        End Function

        ''' <summary>
        ''' Child elements are read by name, in any order. Missing ones leave their variable at
        ''' Nothing or its default, and the state is still added. The state element's own name is
        ''' stored as nodeName, alongside the Name text.
        ''' </summary>
        Private Sub pBuildFSMStates(ByVal FSMStates As FSMStates, ByVal stateNode As Xml.XmlNode)
            Dim nodeName As String
            Dim stateName As String = Nothing
            Dim stateDesc As String = Nothing
            Dim userCodePosition As eUserCodePosition
            Dim oOutsConfig As FSMStateOutsConfig = Nothing
            Dim oUserCode As FSMUserCode = Nothing

            For Each elemNode As Xml.XmlNode In stateNode.ChildNodes
                If elemNode.NodeType <> Xml.XmlNodeType.Comment Then
                    Select Case elemNode.Name
                        Case XML_ELEM_FSM_STATE_NAME
                            stateName = elemNode.FirstChild.Value

                        Case XML_ELEM_FSM_STATE_DESC
                            ' An empty Description element has no text child, so it is skipped and
                            ' stateDesc stays Nothing.
                            If elemNode.FirstChild Is Nothing Then
                                Continue For 'Se non ho descrizione non aggiungo il nodo all'XML
                            End If

                            stateDesc = elemNode.FirstChild.Value

                        Case XML_ELEM_FSM_STATE_CODE_POS
                            ' The UserCodePosition text is converted implicitly to
                            ' eUserCodePosition.
                            userCodePosition = elemNode.FirstChild.Value

                        Case XML_ELEM_FSM_STATE_OUT_CONFIG
                            oOutsConfig = pBuildOutsConfig(elemNode)

                        Case XML_ELEM_FSM_STATE_CODE
                            oUserCode = pBuildUserCode(elemNode)
                    End Select
                End If
            Next

            'Create states
            nodeName = stateNode.Name

            Dim oState As New FSMState(stateName, stateDesc, nodeName, userCodePosition, oOutsConfig, oUserCode)
            FSMStates.Add(oState)
        End Sub

        ''' <summary>
        ''' Returns Nothing when Output_Configuration has no children at all. Otherwise it adds one
        ''' FSMStateOutConfig per non-comment child, named after that child's element and built from
        ''' its Key, Type and Value children.
        ''' </summary>
        Private Function pBuildOutsConfig(ByVal OutsNode As Xml.XmlNode) As FSMStateOutsConfig
            Dim nodeName As String
            Dim key As String = Nothing
            Dim type As eOutputValueType
            Dim value As String = Nothing
            Dim oSSOConfig As FSMStateOutConfig
            Dim oSOConfig As FSMStateOutsConfig

            If OutsNode.ChildNodes.Count = 0 Then Return Nothing

            oSOConfig = New FSMStateOutsConfig

            For Each outputConfigNode As Xml.XmlNode In OutsNode.ChildNodes
                If outputConfigNode.NodeType <> Xml.XmlNodeType.Comment Then
                    nodeName = outputConfigNode.Name

                    For Each outputNode As Xml.XmlNode In outputConfigNode.ChildNodes
                        Select Case outputNode.Name
                            Case XML_ELEM_FSM_OUTPUT_KEY
                                key = outputNode.FirstChild.Value

                            Case XML_ELEM_FSM_OUTPUT_TYPE
                                ' The Type text is converted to eOutputValueType with CType.
                                type = CType(outputNode.FirstChild.Value, eOutputValueType)

                            Case XML_ELEM_FSM_OUTPUT_VALUE
                                value = outputNode.FirstChild.Value
                        End Select
                    Next

                    oSSOConfig = New FSMStateOutConfig(nodeName, key, type, value)
                    oSOConfig.Add(oSSOConfig)
                End If
            Next

            Return oSOConfig
        End Function

        ''' <summary>
        ''' The Label child is excluded from the size, hence Count - 2. For example, Label plus C0,
        ''' C1 and C2 gives 4 children, aLines(2) and indices 0 to 2. C elements are read from C0
        ''' upward and reading stops at the first missing number. Each C element needs a Line_Text
        ''' child with text, and Label is required.
        ''' </summary>
        Private Function pBuildUserCode(ByVal userCodeNode As Xml.XmlNode) As FSMUserCode
            'The first node contains the label, and every other nodes contains a code line
            Dim aLines(userCodeNode.ChildNodes.Count - 2) As String
            Dim lineNum As Integer
            Dim stateLabel As String = userCodeNode.SelectSingleNode(XML_ELEM_FSM_CODE_LABEL).FirstChild.Value
            Dim userCodeLine As Xml.XmlNode

            userCodeLine = userCodeNode.SelectSingleNode("C" + lineNum.ToString)

            While Not userCodeLine Is Nothing
                aLines(lineNum) = userCodeNode.SelectSingleNode("C" + lineNum.ToString + "/Line_Text").FirstChild.Value
                lineNum += 1

                userCodeLine = userCodeNode.SelectSingleNode("C" + lineNum.ToString)
            End While

            Return New FSMUserCode(stateLabel, aLines)
        End Function

        ''' <summary>
        ''' The Origin and Destination texts are keys into FSMStates, so the states they name must
        ''' already be added. The Priority text is converted implicitly to Integer. The link is
        ''' added even when some parts are missing.
        ''' </summary>
        Private Sub pBuildFSMLinks(ByVal FSMLinks As FSMLinks, ByVal linkNode As Xml.XmlNode, ByVal FSMStates As FSMStates)
            Dim linkName As String = Nothing
            Dim linkOriginState As FSMState = Nothing
            Dim linkDestinationState As FSMState = Nothing
            Dim linkPriority As Integer
            Dim linkCondition As FSMLinkElements = Nothing
            Dim FSMLink As FSMLink

            For Each linkElemsNode As Xml.XmlNode In linkNode.ChildNodes
                If linkElemsNode.NodeType <> Xml.XmlNodeType.Comment Then
                    Select Case linkElemsNode.Name
                        Case XML_ELEM_FSM_LINK_NAME
                            If linkElemsNode.FirstChild Is Nothing Then
                                Continue For 'If there is no name entered, the link is not written
                            End If

                            linkName = linkElemsNode.FirstChild.Value

                        Case XML_ELEM_FSM_LINK_PRIORITY
                            linkPriority = linkElemsNode.FirstChild.Value

                        Case XML_ELEM_FSM_LINK_ORIGIN
                            linkOriginState = FSMStates.Item(linkElemsNode.FirstChild.Value)

                        Case XML_ELEM_FSM_LINK_DESTINATION
                            linkDestinationState = FSMStates.Item(linkElemsNode.FirstChild.Value)

                        Case XML_ELEM_FSM_LINK_CONDITION
                            If linkElemsNode.ChildNodes.Count = 0 Then
                                Continue For 'If the link has no Condition, the condition node is not written
                            End If

                            ' A fresh FSMLinkElements is created only for a non-empty Condition;
                            ' otherwise linkCondition stays Nothing.
                            linkCondition = New FSMLinkElements
                            pBuildCondition(linkElemsNode, linkCondition)
                    End Select
                End If
            Next

            'Create link
            FSMLink = New FSMLink(linkName, linkOriginState, linkDestinationState, linkPriority, linkCondition)
            FSMLinks.Add(FSMLink)
        End Sub

        ''' <summary>
        ''' Each non-comment child of Condition becomes one FSMLinkElement, built from its Name and
        ''' Type children. The child's own element name becomes the element's Key, and the Type text
        ''' is converted to eLinkElementType with CType.
        ''' </summary>
        Private Sub pBuildCondition(ByVal conditionNode As Xml.XmlNode, ByVal FSMCondition As FSMLinkElements)
            Dim linkElementName As String
            Dim linkElement As FSMLinkElement
            Dim linkElementType As eLinkElementType
            Dim elementName As String = Nothing

            For Each addNode As Xml.XmlNode In conditionNode.ChildNodes
                If addNode.NodeType <> Xml.XmlNodeType.Comment Then
                    For Each elemNode As Xml.XmlNode In addNode.ChildNodes
                        If elemNode.NodeType <> Xml.XmlNodeType.Comment Then
                            Select Case elemNode.Name
                                Case XML_ELEM_FSM_LINK_ELEM_NAME
                                    elementName = elemNode.FirstChild.Value

                                Case XML_ELEM_FSM_LINK_ELEM_TYPE
                                    linkElementType = CType(elemNode.FirstChild.Value, eLinkElementType)
                            End Select
                        End If
                    Next

                    linkElementName = addNode.Name

                    linkElement = New FSMLinkElement(elementName, linkElementType)
                    linkElement.Key = linkElementName
                    FSMCondition.Add(linkElement)
                End If
            Next
        End Sub
#End Region
    End Class

End Namespace
