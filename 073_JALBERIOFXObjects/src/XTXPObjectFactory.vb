Imports System.IO
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' Builds XTXPObject instances. The fixed DB lengths come from the object element, inputs come
    ''' from each module's AO and DO points, and outputs come from its AI and DI points plus the
    ''' alarm and counter outputs.
    ''' </summary>
    Friend Class XTXPObjectFactory
        Inherits NativeObjectFactory

#Region " Constants "
        'Similar to DataFolder - From the spec (\JALBERIO.FX\Welcome_Default.xml):
        'Application/Software id="" / Type="" name="...."
        Private Const SW_ID_OBJ_XT_XP As String = "O_XT9100_id"

        ' XML Elements
        Private Const XML_ELEM_OBJ_XTXP_DDB As String = "FixedDDB"
        Private Const XML_ELEM_OBJ_XTXP_SHDB As String = "FixedSHDB"

        'xml for the whole app
        Private Const XML_ELEM_OBJ_XTXP_MODULES As String = "Modules"
        Private Const XML_ELEM_OBJ_XTXP_OUTPUTS As String = "Outputs"

        'xml for a point set
        Private Const XML_ELEM_XP_AI As String = "AI"
        Private Const XML_ELEM_XP_DI As String = "DI"
        Private Const XML_ELEM_XP_AO As String = "AO"
        Private Const XML_ELEM_XP_DO As String = "DO"
        Private Const XML_ELEM_OBJ_MAX_INSTANCES As String = "MaxInstances"

        'xml for a point type 
        Private Const XML_ELEM_XP_NUM_POINTS As String = "Number"
        Private Const XML_ELEM_XP_POINT_ATTRIBUTES As String = "Attributes"
        Private Const XML_ELEM_XT_ATTR_N2ADDRESS = "N2_Address"
        Private Const XML_ELEM_XT_ATTR_PRIORITY = "Priority"
        Private Const XML_ELEM_XT_ATTR_POWERLINE_FREQ = "Powerline_Freq"
        Private Const XML_ELEM_XT_ATTR_BEHAV_COMM_FAIL = "Behaviour_OnCommFailure"
        Private Const XML_ELEM_XT_ATTR_MTBC = "MaxTimeBetweenComm"
        Private Const XML_ELEM_XT_ATTR_DO_PULSE_TIME = "DO_PulseTime"

        'xml for a point 
        Private Const XML_ELEM_XP_POINT_INS As String = "InReferences"
        Private Const XML_ELEM_XP_POINT_OUTS As String = "OutReferences"
        Private Const XML_ELEM_XP_POINT_TYPE As String = "SNVTType"
        Private Const XML_ELEM_XP_POINT_VALUE As String = "Value"
        Private Const XML_ELEM_XP_POINT_ATTR_ALIAS As String = "Alias"

        Private Const XML_ELEM_XT_ATTRIBUTES As String = "Attributes"
        'Xtreme Protocol Attributes
        Private Const XP_ATTR_COUNTER_LENGTH As String = "Counter_Length"
#End Region

#Region " Member Variables "
        Dim mbtRow As Byte
        Dim mbtCol As Byte
        Dim msPath As String
        Dim moFirstModuleName As String
        Dim moTB As TypeBuilderEx
        Dim mi_Num_Instance As Integer = 1
#End Region

#Region " Constructor: XtremeObjectFactory "
        Public Sub New(ByVal path As String)
            MyBase.New(path)
            msPath = path
        End Sub

        Public Sub New(ByVal path As String, ByVal typeBuilder As TypeBuilderEx, _
                       ByVal row As Byte, ByVal col As Byte)
            MyBase.New(path, typeBuilder)
            mbtRow = row
            mbtCol = col
            msPath = path
            moTB = typeBuilder
        End Sub
#End Region

#Region " Accessor Functions "

        Friend Sub SetNumInstance(ByVal numInst As Integer)
            ' Stores one more than the value given: SetNumInstance(0) makes the instance number 1,
            ' which is also the default when this is never called.
            mi_Num_Instance = numInst + 1
        End Sub

        Public Overrides Function CreateInstance(ByVal swID As String, ByVal el As Xml.XmlElement) As AppObject
            'Architect:
            'Setting the object icon and the object in general.
            'Loads the node information form an xml file (Welcome_Default.xml).

            'Application/Software id="" / Type="" name="...."
            'Applicatin_Type/Name="" / Value="" 
            'Application_Discription/Name="" / Value="" 

            Dim lDDB As Integer   ' fixed data db length
            Dim lSHDB As Integer  ' fixed string heap db length
            Dim oDims As JALBERIO.FX.Common.FwDimension

            Dim oNO As NativeObject = MyBase.CreateInstance(swID, el)
            Dim oXP As XTXPObject

            ' A missing FixedDDB or FixedSHDB element raises NullReferenceException at FirstChild,
            ' and non-numeric text raises InvalidCastException.
            lDDB = CInt(el.SelectSingleNode(XML_ELEM_OBJ_XTXP_DDB).FirstChild.Value)
            lSHDB = CInt(el.SelectSingleNode(XML_ELEM_OBJ_XTXP_SHDB).FirstChild.Value)
            oDims = New JALBERIO.FX.Common.FwDimension(0, lDDB, 0, lSHDB)

            oXP = New XTXPObject(msPath, oNO.Name, oNO.Description, oNO.ObjIcon, swID, oNO.Category, _
                                 oDims, oNO.FwID, mbtRow, mbtCol, moTB, mi_Num_Instance)
            Return oXP
        End Function

        Public Overrides Sub CreateProfile(ByVal appObj As AppObject, ByVal oEl As System.Xml.XmlElement)
            Dim atts As Attributes = Nothing
            Dim lHasCounters As Boolean = False
            Dim oAttsEl As Xml.XmlElement
            Dim xtxpObj As XTXPObject

            ' appObj must be an XTXPObject, or the cast throws InvalidCastException.
            xtxpObj = CType(appObj, XTXPObject)

            Dim inps As Inputs = New Inputs
            Dim outs As Outputs = New Outputs

            'Alarm of all AIs and DIs -> to be placed as the first output
            'Alarm of all AOs and DOs -> to be placed as the second output
            Call pBuildInps(xtxpObj, inps)
            Call pBuildOuts(xtxpObj, outs)
            ' Here point outputs come first and special outputs are appended after them, as in
            ' pBuildObjectProfile.
            Call pBuildSpecialOuts(xtxpObj, outs)

            ' set correct flag, if there are counters
            If xtxpObj.NumberOfCounters > 0 Then lHasCounters = True

            oAttsEl = CType(oEl.SelectSingleNode(XML_ELEM_XT_ATTRIBUTES), Xml.XmlElement)
            ' With no Attributes element, or an empty one, atts stays Nothing and
            ' xtxpObj.Attributes is set to Nothing.
            If oAttsEl IsNot Nothing AndAlso oAttsEl.ChildNodes.Count > 0 Then
                atts = New Attributes
                pBuildAtts(atts, oAttsEl, _
                           lHasCounters)
            End If

            xtxpObj.Attributes = atts

            Dim oProfile As New ObjectProfile(inps, outs, atts)
            appObj.AttachProfile(oProfile)
        End Sub
#End Region

#Region " Private Functions "

        Private Sub pBuildInps(ByVal xtxpObj As XTXPObject, ByVal Inps As Inputs)
            Dim lOffset As Integer = xtxpObj.CDBLength
            For Each oModule As XPModule In xtxpObj.ExpModules
                For Each output As XPOutputPoint In oModule.XPOutputPoints
                    ' Offsets chain: each input starts at the previous input's offset plus that
                    ' input's size. For example, with CDBLength 10 and sizes 2 and 4, the offsets
                    ' are 10, 12 and 16.
                    If Inps.Count > 0 Then lOffset += Inps(Inps.Count - 1).FWInfo.Size
                    ' Input indices are one-based, because Count + 1 is read before Add.
                    output.CreateInput(Nothing, CShort(Inps.Count + 1), lOffset)
                    output.Input.SetIndex(CShort(Inps.Count + 1))
                    Inps.Add(output.Input)
                Next
            Next
        End Sub

        Private Sub pBuildOuts(ByVal xtxpObj As XTXPObject, _
                                     ByVal Outs As Outputs)
            ' Point outputs start after the object outputs offset, the alarm output, if any, and 4
            ' per counter. For example, an offset of 20 with 2 counters and no alarm gives 28.
            Dim lOffset As Integer = xtxpObj.GetObjectOutputsOffset() + pGetAlarmLength(xtxpObj) + (xtxpObj.NumberOfCounters * 4)
            For Each oModule As XPModule In xtxpObj.ExpModules
                For Each input As XPInputPoint In oModule.XPInputPoints
                    If Outs.Count > 0 Then lOffset += Outs(Outs.Count - 1).FWInfo.Size
                    ' Output indices are zero-based, taken from Count before Add.
                    input.CreateOutput(Nothing, CShort(Outs.Count), lOffset)
                    input.Output.SetIndex(CShort(Outs.Count))
                    Outs.Add(input.Output)
                Next
            Next
        End Sub

        Private Sub pBuildSpecialOuts(ByVal xtxpObj As XTXPObject, _
                                      ByVal Outs As Outputs)

            'Create the Alarm_Status byte (0x52) with ID 83
            Dim iAlarmLen As Integer = pGetAlarmLength(xtxpObj)
            If iAlarmLen > 0 Then

                'NOTE: The XP102's only input is a single alarm digital input representing 
                'an alarm status comprised of any one of the analog or digital inputs being
                'in alarm. So, it will be displayed in a byte (channel 0x52) with an ID of 
                '83.

                Dim strDesc As String = "AI AlarmStatus"
                Dim strType As String = "83"
                Dim fw As New FWInfo(JALBERIO.Common.Objects.eFwDBType.Output, iAlarmLen, 0S)
                fw.SetOffset(xtxpObj.GetObjectOutputsOffset)
                Dim output As New Output(strDesc, moTypeBuilder.Build(strType), _
                                         True, fw, False, False, True)
                output.SetIndex(0)
                Outs.Add(output)
            End If

            'Create counter words if there are any configured counters
            If xtxpObj.NumberOfCounters > 0 Then
                For i As Integer = 0 To xtxpObj.NumberOfCounters - 1
                    Dim strDesc As String = "Binary (" & i & ") Counter"
                    Dim strType As String = "51"
                    Dim fw As New FWInfo(JALBERIO.Common.Objects.eFwDBType.Output, 4, CType(i, Int16))
                    ' Counter i sits 4 past counter i-1, after the alarm output. With an outputs
                    ' offset of 20 and no alarm, counters 0, 1 and 2 sit at 20, 24 and 28.
                    fw.SetOffset(xtxpObj.GetObjectOutputsOffset + CType(iAlarmLen + i * 4, Int16))
                    Dim oType As JALBERIO.Common.Types.Type = moTypeBuilder.Build(strType)
                    Dim output As New Output(strDesc, oType, True, fw, False, False, True)
                    output.SetIndex(CInt(i))
                    ' Unlike point outputs, counter outputs are marked writable in the display.
                    output.DisplayWritable = True
                    Outs.Add(output)
                Next
            End If

        End Sub

        ' The alarm status output is only built when the first module in the stack is named
        ' XP102; the other modules are not checked. With 8 or fewer input points its width is 2,
        ' and with 9 or more it is 4; without it the length is 0.
        Private Function pGetAlarmLength(ByVal xtxpObj As XTXPObject) As Integer
            If xtxpObj.ExpModules.Count > 0 AndAlso xtxpObj.ExpModules.Item(0).Name = "XP102" Then
                If xtxpObj.ExpModules.Item(0).XPInputPoints.Count > 8 Then Return 4
                Return 2
            End If
            Return 0
        End Function

        Private Sub pBuildAtts(ByVal Atts As Attributes, ByVal AttsEl As Xml.XmlElement, _
                               ByVal hasCounters As Boolean)
            Dim oAttbt As Attribute, oAttDoc As Xml.XmlDocument
            Dim oEl As Xml.XmlElement
            Dim fw As FWInfo, oType As JALBERIO.Common.Types.Type
            Dim sAttrType As String, sAttrValue As String = Nothing
            Dim sName As String
            Dim sAttrDef As String

            ' An empty collection means the attributes are built from their definitions. Otherwise
            ' each child name of AttsEl is looked up in Atts by name and only its value is set.
            If Atts.Count = 0 Then    ' first time creating atts 
                Dim sName2 As String
                For Each appNode As Xml.XmlNode In AttsEl.ChildNodes
                    ' oType is cleared for each attribute so that a type never carries over from
                    ' the previous one.
                    oType = Nothing
                    sName = appNode.Name
                    For Each pointNode As Xml.XmlNode In appNode.ChildNodes
                        sName2 = pointNode.Name
                        If sName2 = XML_ELEM_XP_POINT_TYPE Then
                            sAttrType = pointNode.FirstChild.Value       ' assume type attribute first 
                            oType = moTypeBuilder.Build(sAttrType)
                        ElseIf sName2 = XML_ELEM_ATT_DEFAULT_VALUE Then
                            sAttrDef = pointNode.FirstChild.Value
                        End If
                    Next
                    fw = New FWInfo(JALBERIO.Common.Objects.eFwDBType.Attribute, CInt(oType.Length), 0S)
                    oAttbt = New StandardAttribute(sName, oType, _
                                                   True, fw)
                    oAttbt.SetDefault(sAttrDef)
                    Atts.Add(oAttbt)
                Next
            Else   ' assume that Atts already contains atts from .omf file 
                For Each appNode As Xml.XmlNode In AttsEl.ChildNodes
                    sAttrValue = appNode.FirstChild.Value
                    Atts.Item(appNode.Name).SetValue(sAttrValue)
                Next
            End If

            'count what counters are set to and create attributes accordingly
            If hasCounters AndAlso Atts.Item(XP_ATTR_COUNTER_LENGTH) Is Nothing Then
                ' This runs after both the fresh and the reloaded branch.
                Dim sCounterLengths As String

                ' moFirstModuleName is only assigned in Update, and only when at least one module
                ' is listed. Before that it is Nothing and the file name is built without a module
                ' name.
                sCounterLengths = msPath & "\" & SW_ID_OBJ_XT_XP & "\" & moFirstModuleName & "\" & _
                moFirstModuleName & ".xml"

                oAttDoc = New Xml.XmlDocument
                oAttDoc.Load(sCounterLengths)
                oEl = oAttDoc.DocumentElement
                ' The counter length type is the text of the first node under the first child of
                ' the module file's Attributes element.
                oType = moTypeBuilder.Build(oEl.SelectSingleNode("Attributes").FirstChild.FirstChild.Value)

                oAttbt = New StandardAttribute(XP_ATTR_COUNTER_LENGTH, oType)
                oAttbt.SetDefault()
                Atts.Add(oAttbt)
            End If

        End Sub

        ''' <summary>
        ''' After making a copy, get all the children that have gotten changed and update the origonal 
        ''' object.
        ''' </summary>
        ''' <param name="appObj"></param>
        ''' <param name="oEl"></param>
        ''' <remarks></remarks>
        Public Overrides Function Update(ByVal appObj As AppObject, ByVal oEl As System.Xml.XmlElement) As AppObject
            'Instance Specific Implementation:
            'After dropping down an Object, this function updates any information the user sets
            'from any blank or default fields that the user sets.  It also updates the types of
            'the objects point sets.  The information comes from a xml file in the 
            'SW directory residing parallel to the ITP directory in the 
            'JALBERIO directory for the configurations that is the folder DF_XT9100.  The xml file is in the folder 
            'residing in the folder XT9000 which resides in the DataFolder folder and called XT9000.xml.  
            'XT9000.xml is the file showing all the instance of their point types, any values that
            'can be changed, and if any are updatable.

            Dim sModuleNames() As String
            Dim bNumAis, bNumAos, bNumDis, bNumDos As Byte
            Dim bRow As Byte, bCol As Byte
            Dim xtxpConfig As XTXPConfigurationTable = New XTXPConfigurationTable
            Dim oAiEl As Xml.XmlElement, oDo As Xml.XmlDocument = New Xml.XmlDocument
            Dim xtxpObj As XTXPObject, sUserName As String = Nothing, oObjProfile As ObjectProfile
            Dim sKey As String = Nothing, lNumExp As Integer = 0, _
              sFilePath As String, sModule As String, oModules As XPModules = New XPModules, _
              oModule As XPModule


            ' Create this object based on values given in Architecture Tool.
            xtxpObj = CType(appObj.Clone(), XTXPObject)
            ' All changes below go to the object returned by Clone, which is what Update returns.
            For Each oAppElem As Xml.XmlNode In oEl.ChildNodes
                If Not oAppElem.NodeType = Xml.XmlNodeType.Comment Then
                    Select Case oAppElem.Name
                        'This is the name shown in the explorer and within the titlebar of the viewport.
                        Case XML_ELEM_OBJ_USERNAME
                            sUserName = oAppElem.FirstChild.Value

                            'Error Message: cause: value of the Key flag set to true in Welcome_Default.xml file.
                        Case XML_ELEM_OBJ_KEY
                            sKey = oAppElem.FirstChild.Value

                        Case XML_ELEM_OBJ_XTXP_MODULES
                            For Each oModuleElem As Xml.XmlNode In oAppElem
                                ' Only element children count as modules, so comments between them
                                ' do not create modules.
                                If oModuleElem.NodeType = Xml.XmlNodeType.Element Then

                                    sModule = oModuleElem.Name
                                    sFilePath = Path.Combine(DataFolder, xtxpObj.SwID) & "\"

                                    ' oDo is reused, and each Load replaces the previous module's
                                    ' document. The path is
                                    ' DataFolder\<SwID>\<module>\<module>.xml.
                                    oDo.Load(Path.Combine(sFilePath, sModule & "\" & sModule & ".xml"))
                                    oAiEl = CType(oDo.DocumentElement(), Xml.XmlElement)

                                    bNumAis = pGetNumPoints(oAiEl, XML_ELEM_XP_AI)
                                    bNumDis = pGetNumPoints(oAiEl, XML_ELEM_XP_DI)
                                    bNumAos = pGetNumPoints(oAiEl, XML_ELEM_XP_AO)
                                    bNumDos = pGetNumPoints(oAiEl, XML_ELEM_XP_DO)

                                    ' lNumExp is passed before it is increased, so each module
                                    ' receives the total point count of the modules above it. For
                                    ' example, modules with 8 and 6 points get 0 and 8, and
                                    ' lNumExp ends at 14.
                                    oModule = New XPModule(sModule, sFilePath, bNumAis, bNumAos, _
                                                           bNumDis, bNumDos, moTB, lNumExp)

                                    oModules.Add(oModule)      'List of all XP modules that could be added.
                                    lNumExp += oModule.NumAIs + oModule.NumAOs + oModule.NumDIs + oModule.NumDOs
                                End If
                            Next

                            'If number of expansion modules is greater than zero.
                            If oModules.Count > 0 Then

                                'ReDim the sModules string which contain the name of each expansion module.
                                ReDim sModuleNames(oModules.Count - 1)
                                ' CreateModules is reached only when at least one module element
                                ' was found.
                                For i As Integer = 0 To oModules.Count - 1
                                    sModuleNames(i) = oModules(i).Name
                                Next

                                'Get the highest control module in the stack of XP32x modules, e.i. the first
                                'module.
                                moFirstModuleName = sModuleNames(0)

                                ' Get the row and column of the given XP32x Module.
                                bRow = xtxpConfig.GetRow(sModuleNames)
                                bCol = xtxpConfig.GetCol(sModuleNames)

                                'Create the Expansion module if its valid.
                                xtxpObj.CreateModules(bRow, bCol, oModules)

                            End If
                    End Select
                End If
            Next

            ' Create this object's profile based on values given in Architecture Tool.
            oObjProfile = pBuildObjectProfile(xtxpObj, oEl)
            ' The profile must be built after the Modules element has created ExpModules, because
            ' the update helpers index into them.
            xtxpObj.AttachProfile(oObjProfile)

            'Set the object's user name(viewport title), database key
            'and check what type the object is.
            xtxpObj.UserName = sUserName
            ' When the XML has no key, Key is left as it is on xtxpObj.
            If Not sKey Is Nothing Then
                xtxpObj.Key = sKey
            Else
                'xtxp never has the key equal to null, unlike bacnet
            End If

            Call ObjectFactory.SetObjectItemKeys(xtxpObj)
            Return xtxpObj
        End Function

        'Returns the number of points of the given point type in a module definition.
        Private Function pGetNumPoints(ByVal el As Xml.XmlElement, ByVal pointType As String) As Byte
            Dim oEl As Xml.XmlNode = el.SelectSingleNode(pointType)
            If oEl IsNot Nothing Then
                ' CByte throws OverflowException for counts above 255 and InvalidCastException for
                ' text that is not a number. A missing Number element fails at FirstChild.
                Return CByte(oEl.SelectSingleNode(XML_ELEM_XP_NUM_POINTS).FirstChild.Value)
            Else
                ' A module with no section of this point type has zero such points.
                Return 0
            End If
        End Function

        'This is called when the xtxp object is being loaded into memory.
        'Builds all the actual field device object inputs and outputs.
        'Sets any counter outputs by calling a function.
        'Sets all outputs that got alias by calling another function.
        Private Function pBuildObjectProfile(ByVal oXTXPObj As XTXPObject, _
                                             ByVal oEl As Xml.XmlElement) As ObjectProfile
            'Updates Inputs, Outputs, and Attributes.
            Dim atts As Attributes = Nothing
            Dim lHasCounters As Boolean = False

            Dim oAttsEl As Xml.XmlElement = CType(oEl.SelectSingleNode("Attributes"), Xml.XmlElement)
            Dim oAppElem As Xml.XmlElement
            Dim oOutputsEl As Xml.XmlElement
            If oAttsEl IsNot Nothing AndAlso oAttsEl.ChildNodes.Count > 0 Then
                ' The object's existing collection is updated in place, so pBuildAtts takes its
                ' value-setting branch when the collection already holds attributes.
                atts = oXTXPObj.Attributes

                If oXTXPObj.NumberOfCounters > 0 Then lHasCounters = True

                pBuildAtts(atts, oAttsEl, lHasCounters)
            End If

            Dim Inps As Inputs = New Inputs
            Dim Outs As Outputs = New Outputs

            'Updates the inputs.
            oAppElem = CType(oEl.SelectSingleNode(XML_ELEM_OBJ_XTXP_MODULES), Xml.XmlElement)
            oOutputsEl = CType(oEl.SelectSingleNode(XML_ELEM_OBJ_XTXP_OUTPUTS), Xml.XmlElement)
            pUpdateInps(oXTXPObj, Inps, oAppElem)

            'Updates the outputs.
            pUpdateOuts(oXTXPObj, Outs, oAppElem, oOutputsEl)

            ' Special outputs are added after the point outputs, as in CreateProfile, so the point
            ' outputs keep the same offsets and indexes.
            Call pBuildSpecialOuts(oXTXPObj, Outs)

            'Put together all the object's profile.
            Return New ObjectProfile(Inps, Outs, atts)
        End Function


        'Associated with the updating of the inputs.
        Private Sub pUpdateInps(ByVal xtxpObj As XTXPObject, _
                                   ByVal Inps As Inputs, _
                                   ByVal oAppElem As Xml.XmlElement)

            Dim lOffset As Integer = xtxpObj.CDBLength
            Dim sDesc As String = Nothing
            Dim oXTXP_Doc As Xml.XmlDocument = New Xml.XmlDocument
            Dim iMds As Integer = 0
            Dim sValue As String

            Dim lCount As Integer
            Dim ListTag, Child As Xml.XmlNode


            ' iMds advances for every child node of the Modules element, not only elements, so
            ' these children must line up one-to-one and in order with xtxpObj.ExpModules.
            For Each ListTag In oAppElem.ChildNodes                    'For every expansion module.
                lCount = 0
                For Each Child In ListTag.ChildNodes                '(AI, DI, AO, DO) For every child in a given expansion module.
                    ' lCount restarts for each module, and the Nth AO or DO element maps to the
                    ' Nth XPOutputPoint, so the document order must follow the point order.
                    If Child.Name = XML_ELEM_XP_AO Or Child.Name = XML_ELEM_XP_DO Then

                        Dim oExpOutPoint As XPOutputPoint = CType(xtxpObj.ExpModules(iMds).XPOutputPoints(lCount), XPOutputPoint)

                        ' sDesc is reset to the point name on every child below, so an alias only
                        ' holds when Alias is the last child. A point with no children keeps sDesc
                        ' from the previous point.
                        Dim pointAttCount = 0
                        'For every element in a given child.

                        For Each oPointconfig As Xml.XmlNode In Child.ChildNodes

                            'Set the point's name which will change if an alias is given.
                            sDesc = oExpOutPoint.Name

                            'Get the points Alias.
                            If oPointconfig.Name = XML_ELEM_XP_POINT_ATTR_ALIAS Then
                                sDesc = oPointconfig.FirstChild.Value
                            Else
                                'Set the attribute value.
                                sValue = oPointconfig.FirstChild.Value
                                ' Non-alias children set the point's attributes by position: the
                                ' first sets PointAttributes(0), the next PointAttributes(1), and
                                ' so on.
                                xtxpObj.ExpModules(iMds).XPOutputPoints(lCount).PointAttributes(pointAttCount).SetValue(sValue)
                                pointAttCount = pointAttCount + 1
                            End If

                        Next


                        'Create the actual inputs of every AO and DO on every expansion module.
                        If Inps.Count > 0 Then lOffset += Inps(Inps.Count - 1).FWInfo.Size
                        oExpOutPoint.CreateInput(sDesc, CShort(Inps.Count + 1), lOffset)
                        oExpOutPoint.Input.UserName = sDesc  'If user alias was changed.
                        oExpOutPoint.SetName(sDesc)          'Change the name of the output if an alias was given.
                        oExpOutPoint.Input.SetIndex(CShort(Inps.Count + 1))
                        Inps.Add(oExpOutPoint.Input)
                        lCount = lCount + 1

                    End If
                Next
                iMds = iMds + 1
            Next


        End Sub

        Private Sub pUpdateOuts(ByVal xtxpObj As XTXPObject, _
                                ByVal Outs As Outputs, _
                                ByVal oAppElem As Xml.XmlElement, _
                                ByVal oOutputsEl As Xml.XmlElement)

            Dim lOffset As Integer = xtxpObj.GetObjectOutputsOffset() + pGetAlarmLength(xtxpObj) + (xtxpObj.NumberOfCounters * 4)
            Dim sDesc As String = Nothing
            Dim oXTXP_Doc As Xml.XmlDocument = New Xml.XmlDocument
            Dim iMds As Integer = 0
            Dim sValue As String
            Dim lCount As Integer
            Dim ListTag, Child As Xml.XmlNode

            For Each ListTag In oAppElem.ChildNodes                    'For every expansion module.
                lCount = 0
                For Each Child In ListTag.ChildNodes                   'For every child in a given expansion module.

                    ' The Nth AI or DI element maps to the Nth XPInputPoint of the module, in
                    ' document order.
                    If Child.Name = XML_ELEM_XP_AI Or Child.Name = XML_ELEM_XP_DI Then

                        Dim oExpInPoint As XPInputPoint = CType(xtxpObj.ExpModules(iMds).XPInputPoints(lCount), XPInputPoint)
                        Dim pointAttCount = 0

                        'For every element in a given child.
                        For Each oPointconfig As Xml.XmlNode In Child.ChildNodes
                            ' sDesc is reset to the point name on every child, so an alias only
                            ' survives when Alias is the last child of the AI or DI element.
                            sDesc = oExpInPoint.Name

                            'Get the points Alias.
                            If oPointconfig.Name = XML_ELEM_XP_POINT_ATTR_ALIAS Then
                                sDesc = oPointconfig.FirstChild.Value

                                'If class is fixed input, alias has to be named in lower case.
                                If sDesc.Length > 8 AndAlso sDesc(8) = "0" And sDesc(0) = "A" Then
                                    sDesc = sDesc.ToLower
                                End If
                            Else
                                'Set the attribute value.
                                sValue = oPointconfig.FirstChild.Value
                                xtxpObj.ExpModules(iMds).XPInputPoints(lCount).PointAttributes(pointAttCount).SetValue(sValue)
                                pointAttCount = pointAttCount + 1
                            End If
                        Next


                        'If no alias is given, just use the name of the point.
                        If sDesc Is Nothing Then sDesc = oExpInPoint.Name

                        'Create the actual outputs of every AI and DI on every expansion module.
                        If Outs.Count > 0 Then lOffset += Outs(Outs.Count - 1).FWInfo.Size
                        oExpInPoint.CreateOutput(sDesc, CShort(Outs.Count), lOffset)
                        oExpInPoint.Output.UserName = sDesc              'If user alias was changed.
                        oExpInPoint.SetName(sDesc)          'Change the name of the output if an alias was given.
                        oExpInPoint.Output.SetIndex(CShort(Outs.Count))
                        Outs.Add(oExpInPoint.Output)
                        lCount = lCount + 1

                    End If
                Next
                iMds = iMds + 1
            Next

            ' Make this output cachable (cache value) if user clicks "displayable" check box in 
            ' Application Wizard. 
            Dim lIdx As Integer = 0
            If Not oOutputsEl Is Nothing Then
                For Each oOutput As Output In Outs
                    Dim id As Int16 = oOutput.Index
                    ' The index is formatted as at least two uppercase hex digits: index 10 looks
                    ' up "Output0A" and index 3 looks up "Output03".
                    Dim sHex As String = id.ToString("X2")
                    Dim oReal As Xml.XmlElement = CType(oOutputsEl.SelectSingleNode("Output" & sHex), Xml.XmlElement)
                    If Not oReal Is Nothing Then
                        ' Displayable is True only for the exact text "1". Outputs with no
                        ' matching element keep their current setting.
                        oOutput.Displayable = CBool(IIf(oReal.GetAttribute(XML_ATT_OUT_DISPLAYABLE) = "1", True, False))
                    End If
                Next
            End If
        End Sub


#End Region


    End Class

    Public Enum PLC_Connection_Type As Integer
        Is_Not_Connected = 0
        Is_External_Connected = 1
        Is_Macro_Connected = 2
        Is_Internal_Connected = 3

        ' Members the callers use under these names.
        Trend = 4
    End Enum

    Public Enum eCompileType As Integer
        Simple = 0
        DebugList = 1

        ' Members the callers use under these names.
        CompileForFourT = 2
    End Enum

    ''' <summary>
    ''' The values are not contiguous, so they cannot double as zero-based indices.
    ''' </summary>
    Public Enum eIntVarType As Integer
        Int_Constant = 3
        Int_Bit = 4
        Int_Byte = 5
        Int_Bitfield = 8
    End Enum

    Public Enum eLinkElementType As Integer
        Unary_Operator = 1
        Binary_Operator = 2
        Variable = 3
        Open_Parenthesis = 4
        Close_Parenthesis = 5
    End Enum

    Public Enum eOptimizedCode As Integer
        Not_Optimized = 0
        Optimized = 1
    End Enum

    Public Enum eOutputValueType As Integer
        Numeric_Value = 1
        Internal_Variable = 2
    End Enum

    Public Enum ePLCType As Integer
        PLC_Ladder = 0
        PLC_IL = 1
        PLC_FSM = 2
        PLC_NONE = 3
    End Enum

    Public Enum eUserCodePosition As Integer
        During_Output_Update = 0
        Before_Test = 1
        After_Test = 2
    End Enum
End Namespace
