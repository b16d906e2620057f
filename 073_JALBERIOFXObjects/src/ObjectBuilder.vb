' Turns per-object XML definition files under a root folder into application objects, picking one
' of eight factories by software id. Build(swId) loads the object's file, decides whether it is a
' hardware object, has the factory create the instance and its profile, works out the firmware CDB
' size and caches non-hardware samples. Build(swId, node) starts from that sample and has the
' factory apply an application node to it. Macros recurse: BuildMacro calls CreateStructure, which
' calls BuildObjects and pBuildObjs, which call Build or BuildMacro again for every child before
' MacroConnectionBuilder wires the connections.
Imports JALBERIO.FX.Common
Imports TypeSys = JALBERIO.FX.Types
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Objects.PLCCompiler
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports System.IO
Imports System.Xml
Namespace JALBERIO.FX.Objects
Public Class ObjectBuilder
#Region " Constants "
    ''' <summary>
    ''' Separator in generated object keys: parentKey + "/O" + index, so parent "M1" with index 3
    ''' gives "M1/O3".
    ''' </summary>
    Protected Const OBJECT_KEY As String = "/O"

    ''' <summary>
    ''' Software ids, each also the folder and file name of an object definition; pGetObjectFactory
    ''' compares them with incoming ids to choose a factory.
    ''' </summary>
    Private Const SW_ID_OBJ_MACRO As String = "O_Macro"
    Private Const SW_ID_OBJ_PLC As String = "O_plc_id"
    Private Const SW_ID_OBJ_GATEWAY As String = "O_gateway_id"
    Private Const SW_ID_OBJ_ROOM_SNSR As String = "O_NRMSens_id"
    Private Const SW_ID_OBJ_XT_XP As String = "O_XT9100_id"
    ''' <summary>
    ''' Compared against the upper-cased id, so it must stay all upper case for the match to work.
    ''' </summary>
    Private Const SW_ID_FAIL_REL As String = "O_FAILREL_ID"
    ' hw software id
    Private Const ID_OBJ_HARDWARE As String = "HwObject"

    ' xml elements
    Private Const XML_ELEM_OBJ_CONFIGURATION As String = "I_Configuration" ' ObjectFileBuilder
    Private Const XML_ELEM_OBJ_APPOBJS As String = "AppObjects"
    Private Const XML_ELEM_OBJ_APPOBJECT As String = "I_AppObject"
    Private Const XML_ELEM_OBJ_ATTS As String = "Attributes"
    ''' <summary>
    ''' pIsHwObject treats an object as hardware when a category under Attributes carries this
    ''' attribute with any value other than SupportedRefrigerant.
    ''' </summary>
    Private Const XML_ATT_DEVICE_DEPENDENT As String = "DeviceDependent"
    Private Const XML_ATT_SUPP_REFRIGERANT As String = "SupportedRefrigerant"
    ' plc
    Private Const PLC_PARTIAL_RESULT_NAME As String = "PartialResult" ' from Plc Compiler

#End Region

    Private msPath As String
    Private moTypeBuilder As TypeBuilderEx
    Private maObjFactories() As ObjectFactory
    ''' <summary>
    ''' Holds one sample object per swId, filled by Build(swId); hardware objects are never stored,
    ''' and XT/XP entries are stored but never read back.
    ''' </summary>
    Private moTempObjs As Hashtable ' used to store generated objects. key= object id
    ''' <summary>
    ''' Row and column are used only to construct the XT/XP factory; with the two-argument
    ''' constructor both stay 0.
    ''' </summary>
    Private mbtRow As Byte
    Private mbtCol As Byte
    ''' <summary>
    ''' Running count of XT/XP instances built through Build(swId, node); the first one is numbered
    ''' 1.
    ''' </summary>
    Private miXTXP_num_Instances As Integer

    ' event for loading config
    Public Event ObjectLoading(ByVal objName As String, ByVal percent As Integer)

    'Constructor 
    Public Sub New(ByVal path As String, ByVal typeBuilder As TypeBuilderEx)
        msPath = path
        moTypeBuilder = typeBuilder
        ' buildFact
        maObjFactories = pBuildFactories(msPath, moTypeBuilder)
        moTempObjs = New Hashtable(100, 0.8)
        miXTXP_num_Instances = 0
    End Sub
    'Constructor 
    Public Sub New(ByVal path As String, ByVal typeBuilder As TypeBuilderEx, ByVal row As Byte, ByVal col As Byte)
        msPath = path
        moTypeBuilder = typeBuilder
        mbtRow = row
        mbtCol = col
        ' buildFact
        maObjFactories = pBuildFactories(msPath, moTypeBuilder)
        moTempObjs = New Hashtable(100, 0.8)
        miXTXP_num_Instances = 0
    End Sub

    ' loads hardware file in cache
    Public Sub LoadTypes(ByVal varTypes As JALBERIO.Common.Types.VariableTypes)
        ' Only the hardware factory and the native factory at index 0 receive the variable types;
        ' the other factories are not given them here.
        Dim oHwObjFact As HwObjectFactory = CType(pGetObjectFactory(ID_OBJ_HARDWARE), HwObjectFactory)
        oHwObjFact.LoadTypes(varTypes)
        Dim oNative As NativeObjectFactory = CType(maObjFactories(0), NativeObjectFactory)
        oNative.LoadTypes(varTypes)

    End Sub

    Private Function pBuildFactories(ByVal path As String, ByVal typeBuilder As TypeBuilderEx) As ObjectFactory()
        ' A bound of 7 gives eight slots, 0 to 7; pGetObjectFactory and LoadTypes depend on these
        ' exact positions.
        Dim aFactories(7) As ObjectFactory
        aFactories(0) = New NativeObjectFactory(path, typeBuilder)
        aFactories(1) = New MacroObjectFactory(path, typeBuilder)
        aFactories(2) = New HwObjectFactory(path, typeBuilder)
        aFactories(3) = New PLCObjectFactory(path, typeBuilder)
        aFactories(4) = New XTXPObjectFactory(path, typeBuilder, mbtRow, mbtCol)
        aFactories(5) = New GatewayObjectFactory(path, typeBuilder)
        aFactories(6) = New RoomSensorObjectFactory(path, typeBuilder)
        aFactories(7) = New FailRelHwObjectFactory(path, typeBuilder)
        Return aFactories
    End Function

    ''' <summary>
    ''' Maps an id to its factory; any id that matches none of the constants falls back to the
    ''' native factory. Only the fail-relay test is case-insensitive. A Nothing id fails every
    ''' equality test and then reaches id.ToUpper, which throws.
    ''' </summary>
    Private Function pGetObjectFactory(ByVal id As String) As ObjectFactory
        Dim fact As ObjectFactory
        If id = SW_ID_OBJ_PLC Then
            fact = maObjFactories(3)
            Return fact
        ElseIf id = SW_ID_OBJ_XT_XP Then
            fact = maObjFactories(4)
            Return fact
        ElseIf id = ID_OBJ_HARDWARE Then
            fact = maObjFactories(2)
            Return fact
        ElseIf id = SW_ID_OBJ_MACRO Then
            fact = maObjFactories(1)
            Return fact
        ElseIf id = SW_ID_OBJ_GATEWAY Then
            fact = maObjFactories(5)
            Return fact
        ElseIf id = SW_ID_OBJ_ROOM_SNSR Then
            fact = maObjFactories(6)
            Return fact
        ElseIf id.ToUpper = SW_ID_FAIL_REL Then
            fact = maObjFactories(7)
            Return fact
        Else
            fact = maObjFactories(0)
            Return fact
        End If
    End Function

    ' Build a native Object
    Public Function Build(ByVal swId As String) As NativeObject
        ' Creates the sample object for a software id from its definition file, or returns the
        ' cached sample.
        Dim oObj As NativeObject = Nothing
        Dim sId As String
        Dim oObjFact As ObjectFactory

        ' check previously generated objects
        If moTempObjs.ContainsKey(swId) Then
            oObj = CType(moTempObjs(swId), NativeObject)
        End If
        ' if instance is not null and is not XT/XP then return it
        If Not oObj Is Nothing And swId <> SW_ID_OBJ_XT_XP Then
            Return oObj
        End If
        ' load file
        Dim objPath As String = System.IO.Path.Combine(msPath, swId)
        ' The definition sits in a folder named after the id, e.g. swId "O_plc_id" reads
        ' <msPath>\O_plc_id\O_plc_id.xml.
        Dim xmlFile As String = System.IO.Path.Combine(objPath, swId + ".xml")

        Dim xmlDoc As New XmlDocument
        ' Without a resolver, DTDs and external entities referenced by the file are not fetched.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(xmlFile)

        Dim bIsHw As Boolean = pIsHwObject(xmlDoc.DocumentElement)

        ' check hw object
        If bIsHw Then
            ' For hardware the factory is chosen by the hardware id, yet CreateInstance still
            ' receives the real swId.
            sId = ID_OBJ_HARDWARE
        Else
            sId = swId ' object id from sw_id_tbl
        End If
        'BADGE 9
        ' get factory from id
        oObjFact = pGetObjectFactory(sId)
        ' create new instance
        oObj = CType(oObjFact.CreateInstance(swId, xmlDoc.DocumentElement), NativeObject)
        'badge 44
        ' create profile
        oObjFact.CreateProfile(oObj, xmlDoc.DocumentElement)
        'BADGE 9
        ' calculate the cdb size
        If swId <> SW_ID_OBJ_XT_XP And swId <> SW_ID_OBJ_PLC And swId <> SW_ID_OBJ_ROOM_SNSR Then
            ' XT/XP, PLC and room sensor objects skip this step and keep whatever CDB size their
            ' factory set.
            oObj.FWDimension.CDB = pCalculateCDBSize(oObj.Inputs, oObj.Attributes)
        End If

        ' if not is not Hw object then save it
        'BADGE 9
        If Not TypeOf oObj Is HWObject Then
            ' XT/XP samples bypass the cache and are rebuilt on each call; this guard stops a
            ' second Hashtable.Add from throwing on the duplicate key.
            If Not moTempObjs.ContainsKey(swId) Then
                moTempObjs.Add(swId, oObj)
            End If
        End If
        'BADGE 9
        Return oObj
    End Function

    ' build instance and load it from xml file
    Public Function Build(ByVal swId As String, ByVal objNode As XmlNode) As NativeObject
        Dim oAppObj As NativeObject
        Dim oObjFact As ObjectFactory

        ' Gets the sample first; the factory is then picked again, by type for hardware and by the
        ' sample's SwID otherwise.
        Dim oSample As NativeObject = Build(swId)
        Dim sId As String
        If TypeOf oSample Is HWObject Then
            sId = ID_OBJ_HARDWARE
        Else
            sId = oSample.SwID ' object id from sw_id_tbl
        End If

        oObjFact = pGetObjectFactory(sId)
        If swId = SW_ID_OBJ_XT_XP Then
            ' Incremented before being passed on, so numbering starts at 1 and keeps rising for
            ' the builder's lifetime.
            miXTXP_num_Instances = miXTXP_num_Instances + 1
            CType(oObjFact, XTXPObjectFactory).SetNumInstance(miXTXP_num_Instances)
        End If
        ' The factory merges the application node into the sample to produce the object that is
        ' returned.
        oAppObj = CType(oObjFact.Update(oSample, CType(objNode, XmlElement)), NativeObject)
        ' for each item set appObject--applicatio Inuts ec....
        pSetObjectItemParent(oAppObj)
        Return oAppObj
    End Function

    ' build Macro object instance
    Public Function BuildMacro(ByVal sFileName As String) As MacroObject
        Dim oMacroDoc As XmlDocument
        Dim oMacroEl As XmlElement
        Dim oMacroObj As MacroObject
        Dim oMacroFact As MacroObjectFactory

        oMacroDoc = New XmlDocument
        oMacroDoc.XmlResolver = Nothing
        oMacroDoc.Load(sFileName)

        ' The macro definition is the "Macro" child of the file's root element.
        oMacroEl = CType(oMacroDoc.DocumentElement.SelectSingleNode("Macro"), XmlElement)
        oMacroFact = CType(pGetObjectFactory(SW_ID_OBJ_MACRO), MacroObjectFactory)
        ' Unlike the element overload, this path never calls Update, so no user name is read from
        ' the file.
        oMacroObj = CType(oMacroFact.CreateInstance(SW_ID_OBJ_MACRO, oMacroEl), MacroObject)

        oMacroFact.CreateProfile(oMacroObj, oMacroEl)
        oMacroFact.CreateStructure(oMacroObj, oMacroEl, Me, moTypeBuilder)

        ' for each item set appObject--applicatio Inuts ec....
        pSetObjectItemParent(oMacroObj)

        Return oMacroObj
    End Function

    ' build Macro object instance
    Public Function BuildMacro(ByVal parentKey As String, ByVal macroEl As XmlElement) As MacroObject
        Dim oMacroObj As MacroObject
        Dim oMacroFact As MacroObjectFactory

        oMacroFact = CType(pGetObjectFactory(SW_ID_OBJ_MACRO), MacroObjectFactory)
        oMacroObj = CType(oMacroFact.CreateInstance(SW_ID_OBJ_MACRO, macroEl), MacroObject)

        ' The parent key is the fallback when the element has none; it must be set before
        ' CreateStructure, which uses it as the prefix for child keys.
        If oMacroObj.Key Is Nothing Then oMacroObj.Key = parentKey

        oMacroFact.CreateProfile(oMacroObj, macroEl)
        oMacroFact.CreateStructure(oMacroObj, macroEl, Me, moTypeBuilder)
        ' Update requires a user name node and reapplies any key node, which re-keys the object's
        ' items.
        oMacroFact.Update(oMacroObj, macroEl)
        ' for each item set appObject--applicatio Inuts ec....
        pSetObjectItemParent(oMacroObj)

        Return oMacroObj
    End Function

    Public Function BuildObjects(ByVal parentKey As String, ByVal MacroEl As XmlElement, ByVal startIndex As Integer) As AppObjects
        Dim oObjs As AppObjects = Nothing
        Dim oMacroConfEl As XmlNode
        ' This path must exist; if it doesn't, oMacroConfEl is Nothing and reading ChildNodes
        ' throws.
        oMacroConfEl = MacroEl.SelectSingleNode("I_Configuration/AppObjects")
        ' for whatever reason in some file empty object are present
        ' so an appobject collection is created if configuration node has at least a child
        If oMacroConfEl.ChildNodes.Count > 0 Then
            oObjs = New AppObjects
            pBuildObjs(parentKey, oObjs, oMacroConfEl, startIndex)
        End If
        Return oObjs
    End Function

    Private Function pIsHwObject(ByVal objEl As XmlElement) As Boolean
        Dim oAttsNode As XmlNode
        oAttsNode = objEl.SelectSingleNode(XML_ELEM_OBJ_ATTS)
        If oAttsNode IsNot Nothing Then
            ' Each child of Attributes is a category; e.g. DeviceDependent="SupportedRefrigerant"
            ' does not mark hardware, any other value does.
            For Each oAttCatNode As XmlNode In oAttsNode.ChildNodes
                For Each oAttrb As XmlAttribute In oAttCatNode.Attributes
                    If oAttrb.Name = XML_ATT_DEVICE_DEPENDENT And oAttrb.Value <> XML_ATT_SUPP_REFRIGERANT Then
                        Return True
                    End If
                Next
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Header size plus the firmware size of every input and of each attribute that has firmware
    ''' info; e.g. inputs of 2 and 4, one attribute of 1 and one without info give header + 7.
    ''' </summary>
    Private Function pCalculateCDBSize(ByVal inps As Inputs, ByVal atts As Attributes) As Integer
        ' header size
        Dim iCDBSize As Integer = NativeObject.CDBHeaderSize

        ' input size
        If Not inps Is Nothing Then
            Dim oInp As Input
            For Each oInp In inps
                ' Input firmware info is not checked for Nothing, unlike attributes below.
                iCDBSize = iCDBSize + oInp.FWInfo.Size
            Next
        End If

        'atts
        If Not atts Is Nothing Then
            Dim oAtt As Attribute
            For Each oAtt In atts
                'BADGE 18, 22 - eliminated config atts
                If Not oAtt.FWInfo Is Nothing Then
                    iCDBSize = iCDBSize + oAtt.FWInfo.Size
                End If

            Next
        End If
        Return iCDBSize
    End Function

    ''' <summary>
    ''' Missing collections are skipped; every item present gets the object as its parent.
    ''' </summary>
    Private Sub pSetObjectItemParent(ByVal appObject As AppObject)
        If Not appObject.Inputs Is Nothing Then
            ' set inputs parent
            Dim oItem As ObjectItem
            For Each oItem In appObject.Inputs
                oItem.SetObjectParent(appObject)
            Next
        End If
        If Not appObject.Outputs Is Nothing Then
            ' set outputs parent
            Dim oItem As ObjectItem
            For Each oItem In appObject.Outputs
                oItem.SetObjectParent(appObject)
            Next
        End If
        If Not appObject.Attributes Is Nothing Then
            ' set attributes parent
            Dim oItem As ObjectItem
            For Each oItem In appObject.Attributes
                oItem.SetObjectParent(appObject)
            Next
        End If
    End Sub

    ''' <summary>
    ''' startIndex is ByVal, so the caller's counter is unchanged; it advances only for element
    ''' nodes, keeping keys contiguous.
    ''' </summary>
    Private Sub pBuildObjs(ByVal parentKey As String, ByVal oObjs As AppObjects, ByVal oObjsNode As XmlNode, ByVal startIndex As Integer)
        Dim i As Integer
        Dim oObj As AppObject
        Dim oMacoObj As MacroObject
        Dim oObjNode As XmlNode
        Dim sKey As String
        For Each oObjNode In oObjsNode.ChildNodes
            If oObjNode.NodeType = XmlNodeType.Element Then
                ' i counts every child, elements or not, so with four children the third reports
                ' 2*100/4 = 50 percent.
                RaiseEvent ObjectLoading(oObjNode.Name, CInt((i * 100) / oObjsNode.ChildNodes.Count))
                If oObjNode.Name <> SW_ID_OBJ_MACRO Then
                    oObj = Build(oObjNode.Name, oObjNode)
                    ' A key already read from the node is kept; otherwise parent key plus index,
                    ' e.g. "M1/O1".
                    If oObj.Key Is Nothing Then
                        oObj.Key = parentKey + OBJECT_KEY + startIndex.ToString
                    End If
                    ' Item keys are derived from the object key, so this must follow key
                    ' assignment.
                    ObjectFactory.SetObjectItemKeys(oObj)
                    startIndex = startIndex + 1
                    oObjs.Add(oObj)
                Else
                    ' macro
                    sKey = parentKey + OBJECT_KEY + startIndex.ToString
                    oMacoObj = BuildMacro(sKey, CType(oObjNode, XmlElement))
                    startIndex = startIndex + 1
                    oObjs.Add(oMacoObj)
                End If
            End If
            i = i + 1
        Next
    End Sub

#Region " MacroObjectBuilder "
    ''' <summary>
    ''' Factory for macro objects, whose profile comes from the interface node and whose content is
    ''' other objects built recursively.
    ''' </summary>
    Private Class MacroObjectFactory
        Inherits ObjectFactory


        Private Const XML_ELEM_OBJ_EEPROM_USAGE As String = "EEPROMUsage"

        Protected moTypeBuilder As JALBERIO.FX.Types.TypeBuilderEx

        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub
        Public Sub New(ByVal path As String, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
            MyBase.New(path)
            moTypeBuilder = typeBuilder
        End Sub

        ''' <summary>
        ''' Reads name, description, memory usage and key from direct children; missing usage
        ''' elements leave 0, and CShort throws on values beyond the Short range.
        ''' </summary>
        Public Overrides Function CreateInstance(ByVal swID As String, ByVal el As System.Xml.XmlElement) As AppObject
            Dim sName As String = Nothing
            Dim sDesc As String = Nothing
            Dim sKey As String = Nothing
            Dim sHId As String
            Dim nEE As Short, nRam As Short, nBckRam As Short
            Dim oFw As JALBERIO.FX.Common.FwDimension
            Dim oMacoObj As MacroObject

            For Each oChildNode As XmlNode In el.ChildNodes
                If oChildNode.NodeType <> XmlNodeType.Comment Then
                    sHId = oChildNode.Name
                    If sHId = XML_ELEM_OBJ_NAME Then
                        ' name
                        sName = CStr(oChildNode.FirstChild.Value)

                    ElseIf sHId = XML_ELEM_OBJ_DESC Then
                        If Not oChildNode.FirstChild Is Nothing Then
                            sDesc = CStr(oChildNode.FirstChild.Value)
                        End If
                    ElseIf sHId = XML_ELEM_OBJ_EEPROM_USAGE Then
                        nEE = CShort(oChildNode.FirstChild.Value)
                    ElseIf sHId = XML_ELEM_OBJ_RAM_USAGE Then
                        nRam = CShort(oChildNode.FirstChild.Value)
                    ElseIf sHId = XML_ELEM_OBJ_BCK_RAM_USAGE Then
                        nBckRam = CShort(oChildNode.FirstChild.Value)
                    ElseIf sHId = XML_ELEM_OBJ_KEY Then
                        sKey = CStr(oChildNode.FirstChild.Value)
                    End If
                End If
            Next
            ' Memory usage is widened to Integer for the firmware dimensions.
            oFw = New JALBERIO.FX.Common.FwDimension(CInt(nEE), CInt(nRam), CInt(nBckRam))
            oMacoObj = New MacroObject(sName, sDesc, swID, oFw)
            If Not sKey Is Nothing Then
                oMacoObj.Key = sKey
            End If

            Return oMacoObj
        End Function

        Public Overrides Sub CreateProfile(ByVal appObj As AppObject, ByVal el As System.Xml.XmlElement)
            Dim oProf As ObjectProfile
            Dim oInps As Inputs = Nothing
            Dim oOuts As Outputs = Nothing
            Dim oAtts As Attributes = Nothing
            ' extract Inpout Values
            'BADGE 33
            Dim oAppObjNode As XmlNode
            ' The macro interface lives in the I_AppObject node; without it, or with it empty, the
            ' profile gets three Nothing collections.
            oAppObjNode = el.SelectSingleNode(XML_ELEM_OBJ_APPOBJECT)
            If Not oAppObjNode Is Nothing AndAlso oAppObjNode.ChildNodes.Count > 0 Then
                Dim sKey As String
                For Each oChild As XmlNode In oAppObjNode.ChildNodes
                    sKey = oChild.Name
                    If sKey = "InReferences" Then
                        oInps = New Inputs
                        pBuildInps(oInps, CType(oChild, XmlElement))
                    ElseIf sKey = "OutReferences" Then
                        oOuts = New Outputs
                        pBuildOuts(oOuts, CType(oChild, XmlElement), False)
                    ElseIf sKey = "Attributes" Then
                        ' Only an empty attribute collection is created; no attribute items are
                        ' read from this node.
                        oAtts = New Attributes
                    End If
                Next
            End If
            oProf = New ObjectProfile(oInps, oOuts, oAtts)
            appObj.AttachProfile(oProf)
        End Sub

        Public Overrides Function Update(ByVal Obj As AppObject, ByVal el As System.Xml.XmlElement) As AppObject
            ' The user name node is required; a missing one makes SelectSingleNode return Nothing
            ' and this throws.
            Obj.UserName = el.SelectSingleNode(XML_ELEM_OBJ_USERNAME).FirstChild.Value

            If Not el.SelectSingleNode(XML_ELEM_OBJ_KEY) Is Nothing Then
                Obj.Key = el.SelectSingleNode(XML_ELEM_OBJ_KEY).FirstChild.Value
                ' if the key has been just set then I need to set the Key for the
                ' object Itema
                ObjectFactory.SetObjectItemKeys(Obj)
            End If
            Return Obj
        End Function

        ''' <summary>
        ''' Builds the child objects with keys numbered from 1 under the macro's key, loads them
        ''' into the macro, then wires connections against the macro's profile.
        ''' </summary>
        Public Sub CreateStructure(ByVal appObj As AppObject, ByVal el As XmlElement, ByVal objBuilder As ObjectBuilder, ByVal typeBuilder As TypeBuilderEx)
            Dim oMacroObj As MacroObject
            Dim oAppObjs As AppObjects
            Dim oConnBuilder As MacroConnectionBuilder
            Dim iIndex As Integer = 1
            oMacroObj = CType(appObj, MacroObject)
            ' The macro key must already be set here, because it becomes the prefix of every child
            ' key.
            oAppObjs = objBuilder.BuildObjects(oMacroObj.Key, el, iIndex)
            oMacroObj.LoadObjects(oAppObjs)
            oConnBuilder = New MacroConnectionBuilder(typeBuilder)
            oConnBuilder.Build(appObj.Profile, oAppObjs, el)
        End Sub

        ''' <summary>
        ''' Each element child is one input named by its element name; the flags and SNVT list are
        ''' reset for each item so values from the previous item do not carry over.
        ''' </summary>
        Private Sub pBuildInps(ByVal oInps As Inputs, ByVal oInpsEl As XmlElement)
            Dim sName As String
            Dim sSnvtLst As String = Nothing
            Dim bMand As Boolean
            Dim bVisible As Boolean
            Dim oInp As Input


            For Each oItemEl As XmlNode In oInpsEl.ChildNodes
                If oItemEl.NodeType = XmlNodeType.Element Then
                    sName = oItemEl.Name
                    sSnvtLst = Nothing
                    bMand = False
                    bVisible = False
                    For Each oSubItemEl As XmlNode In oItemEl.ChildNodes
                        If oSubItemEl.NodeType = XmlNodeType.Element Then
                            Select Case oSubItemEl.Name
                                Case XML_ELEM_INP_MANDATORY
                                    ' CBool throws if the text isn't a recognisable boolean.
                                    bMand = CBool(oSubItemEl.FirstChild.Value)
                                Case XML_ELEM_INP_SNVT_LIST
                                    sSnvtLst = CStr(oSubItemEl.FirstChild.Value)
                                Case XML_ELEM_ITEM_VISIBLE
                                    bVisible = CBool(oSubItemEl.FirstChild.Value)
                            End Select
                        End If
                    Next
                    oInp = New Input(sName, bVisible, sSnvtLst, bMand)
                    oInps.Add(oInp)
                End If
            Next
        End Sub

        Private Sub pBuildOuts(ByVal oOuts As Outputs, ByVal oOutsEl As XmlElement, ByVal bInternal As Boolean)
            Dim sName As String
            Dim sSnvtLst As String = Nothing
            Dim bVisible As Boolean
            Dim oSnvt As JALBERIO.Common.Types.Type
            Dim oOut As Output
            Dim oSubItemEl As XmlNode

            For Each oItemEl As XmlNode In oOutsEl.ChildNodes
                If oItemEl.NodeType = XmlNodeType.Element Then
                    sName = oItemEl.Name
                    sSnvtLst = Nothing
                    bVisible = False
                    For Each oSubItemEl In oItemEl.ChildNodes
                        If oSubItemEl.NodeType = XmlNodeType.Element Then
                            Select Case oSubItemEl.Name
                                ' Either element supplies the type name; if both appear, the later
                                ' one wins.
                                Case XML_ELEM_ITEM_SNVT_ID, XML_ELEM_ITEM_SNVT
                                    sSnvtLst = CStr(oSubItemEl.FirstChild.Value)
                                Case XML_ELEM_ITEM_VISIBLE
                                    bVisible = CBool(oSubItemEl.FirstChild.Value)

                            End Select
                        End If
                    Next
                    ' The output type is resolved through the type builder from the collected
                    ' name, which is Nothing when neither element was present.
                    oSnvt = moTypeBuilder.Build(sSnvtLst)


                    oOut = New Output(sName, oSnvt, bVisible)
                    oOuts.Add(oOut)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Connects a macro's interface to its inner objects using the macro element's I_AppObject
        ''' references.
        ''' </summary>
        Private Class MacroConnectionBuilder
            Private Const XML_ELEM_OBJ_INTERFACE As String = "I_AppObject"
            Private Const XML_ELEM_OBJ_INPS As String = "InReferences"
            Private Const XML_ELEM_OBJ_OUTS As String = "OutReferences"
            Private Const XML_ELEM_OBJ_ATTS As String = "Attributes"

            Private moTypeBuilder As TypeBuilderEx

            Public Sub New(ByVal oTypeBuilder As TypeBuilderEx)
                moTypeBuilder = oTypeBuilder
            End Sub

            Public Sub Build(ByVal oMcrProfile As ObjectProfile, ByVal objs As AppObjects, ByVal oMacroEl As XmlElement)

                Dim sXPath As String
                Dim oTargetNode As XmlNode

                If Not oMcrProfile.Inputs Is Nothing Then
                    ' Each macro input looks up its node under I_AppObject/InReferences by name;
                    ' targets must be added before the compatibility list is computed from them.
                    For Each oInp As Input In oMcrProfile.Inputs
                        sXPath = XML_ELEM_OBJ_INTERFACE + "/" + XML_ELEM_OBJ_INPS
                        oTargetNode = oMacroEl.SelectSingleNode(sXPath + "/" + oInp.Name)
                        ' build targets
                        Connector.AddTargets(oInp, oTargetNode, objs)
                        ' computes compatibility list for converter/binder
                        oInp.CalculateCompList()
                    Next
                End If


                If Not oMcrProfile.Outputs Is Nothing Then
                    ' Each macro output looks up its node under I_AppObject/OutReferences and is
                    ' registered as a source on the inner objects.
                    For Each oOut As Output In oMcrProfile.Outputs
                        sXPath = XML_ELEM_OBJ_INTERFACE + "/" + XML_ELEM_OBJ_OUTS
                        oTargetNode = oMacroEl.SelectSingleNode(sXPath + "/" + oOut.Name)

                        Connector.AddSource(oOut, oTargetNode, objs, moTypeBuilder)

                    Next
                End If

                ' Runs after the interface links, wiring the inner objects to one another from the
                ' macro element.
                Connector.ConnectObjects(objs, oMacroEl, moTypeBuilder)

            End Sub
        End Class
    End Class

#End Region

End Class
End Namespace
