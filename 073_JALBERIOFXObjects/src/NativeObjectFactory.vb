' Builds native application objects from XML definitions and keeps their firmware database offsets
' consistent. CreateInstance reads the name, description, category, firmware id and memory usage
' from child elements and loads an optional icon from the data folder. CreateProfile parses the
' attribute, input, output and internal-value sections into collections and attaches them as a
' profile. Update clones a template object and applies unit, type, attribute value, displayable
' output, user name and key settings. Whenever types or sizes can change, the pSetOffset overloads
' recompute each item's offset as the running sum of the sizes placed before it, so offsets follow
' position order rather than document order.
Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
Partial Friend Class NativeObjectFactory
	Inherits ObjectFactory
	''' <summary>
	''' Turns type id strings into Type objects and sizes; only the two-argument constructor sets
	''' it, and pBuildOuts, pSetTypes and Update all call it.
	''' </summary>
	Protected moTypeBuilder As Types.TypeBuilderEx
	''' <summary>
	''' Holds whatever LoadTypes was given.
	''' </summary>
	Protected moVarTypes As VariableTypes
	''' <summary>
	''' Leaves moTypeBuilder as Nothing, so this instance can't run any path that builds outputs or
	''' resolves types.
	''' </summary>
	Public Sub New(ByVal path As String)
		MyBase.New(path)
	End Sub

	Public Sub New(ByVal path As String, ByVal typeBuilder As Types.TypeBuilderEx)
		MyBase.New(path)
		moTypeBuilder = typeBuilder
	End Sub

	''' <summary>
	''' Loads variable types into data fields to avoid needing
	''' to rebuild them with each object. This should be called
	''' before any types are created.
	''' </summary>
	Friend Sub LoadTypes(ByVal varTypes As VariableTypes)
		moVarTypes = varTypes
	End Sub

	''' <summary>
	''' Walks the element's direct children once, picking values by element name; a missing element
	''' leaves its string as Nothing or its Short as 0, and unknown elements are ignored.
	''' </summary>
	Public Overrides Function CreateInstance(ByVal swID As String, ByVal el As XmlElement) As AppObject
		Dim sysName As String = Nothing, desc As String = Nothing, category As String = Nothing
		Dim fwId As Short, ramUsage As Short, bckUsage As Short, romUsage As Short
		Dim dimension As JALBERIO.FX.Common.FwDimension, objIcon As Icon = Nothing
		Dim [Object] As NativeObject, elDimension As XmlNode
		Dim objFolder As String, iconPath As String

        ' Comment nodes are skipped; every recognised element needs a text child, and CShort
        ' throws on non-numeric text or values outside -32768 to 32767.
        For Each elDimension In el.ChildNodes
            If elDimension.NodeType <> XmlNodeType.Comment Then
                Select Case elDimension.Name
                    Case XML_ELEM_OBJ_NAME
                        sysName = elDimension.FirstChild.Value
                    Case XML_ELEM_OBJ_DESC
                        desc = elDimension.FirstChild.Value
                    Case XML_ELEM_OBJ_FWID
                        fwId = CShort(elDimension.FirstChild.Value)
                    Case XML_ELEM_OBJ_CATEGORY
                        category = elDimension.FirstChild.Value
                    Case XML_ELEM_OBJ_RAM_USAGE
                        ramUsage = CShort(elDimension.FirstChild.Value)
                    Case XML_ELEM_OBJ_BCK_USAGE
                        bckUsage = CShort(elDimension.FirstChild.Value)
                End Select
            End If
        Next

        ' The icon is looked up by convention, e.g. swID "A12" gives DataFolder\A12\A12.ico; when
        ' that file is absent the object gets no icon.
        objFolder = Path.Combine(DataFolder, swID)
        iconPath = Path.Combine(objFolder, swID & ".ico")
        If File.Exists(iconPath) Then objIcon = New Icon(iconPath)

        ' Bundles the three usage figures into one dimension value handed to the new object.
        dimension = New JALBERIO.FX.Common.FwDimension(romUsage, ramUsage, bckUsage)
        [Object] = New NativeObject(sysName, desc, objIcon, swID, category, dimension, fwId)
        Return [Object]
    End Function

    ''' <summary>
    ''' Each profile section is optional: a collection is created only when its element exists and
    ''' has children, otherwise it stays Nothing and the helpers below skip it.
    ''' </summary>
    Public Overrides Sub CreateProfile(ByVal appObj As AppObject, ByVal oEl As System.Xml.XmlElement)
        Dim oAtts As Attributes = Nothing, oInps As Inputs = Nothing, oOuts As Outputs = Nothing, oObjProfileEl As XmlElement = Nothing, objProfile As ObjectProfile

        oObjProfileEl = oEl.SelectSingleNode(XML_ELEM_OBJ_ATTS)
        If Not oObjProfileEl Is Nothing AndAlso oObjProfileEl.ChildNodes.Count > 0 Then
            oAtts = New Attributes
            pBuildAtts(oAtts, oObjProfileEl)
        End If

        ' Input and output reference sections are found by literal element names rather than
        ' constants.
        oObjProfileEl = oEl.SelectSingleNode("InReferences")
        If Not oObjProfileEl Is Nothing AndAlso oObjProfileEl.ChildNodes.Count > 0 Then
            oInps = New Inputs
            pBuildInps(oInps, oObjProfileEl)
        End If

        ' Outputs from this section are built with bInternal False so they are marked as external.
        oObjProfileEl = oEl.SelectSingleNode("OutReferences")
        If Not oObjProfileEl Is Nothing AndAlso oObjProfileEl.ChildNodes.Count > 0 Then
            oOuts = New Outputs
            pBuildOuts(oOuts, oObjProfileEl, False)
        End If

        ' Internal items are read from the internal-values element, or from the internal-variables
        ' element when the first is absent, and are appended to the same Outputs collection with
        ' bInternal True.
        oObjProfileEl = oEl.SelectSingleNode(XML_ELEM_OBJ_INTVALUES)
        If oObjProfileEl Is Nothing Then oObjProfileEl = oEl.SelectSingleNode(XML_ELEM_OBJ_INTVARIABLES)
        If Not oObjProfileEl Is Nothing AndAlso oObjProfileEl.ChildNodes.Count > 0 Then
            ' Creates the collection here when the object had no output references, so internal
            ' items still have a home.
            If oOuts Is Nothing Then oOuts = New Outputs
            pBuildOuts(oOuts, oObjProfileEl, True)
        End If

        ''set datatype for all outputs with a defined typeID
        If Not oAtts Is Nothing Then pSetTypes(oAtts.RetrieveType, oOuts)

        ' Inputs and attributes share one position space and one offset sequence, while outputs
        ' are laid out per database type.
        pSetOffset(oInps, oAtts)
        pSetOffset(oOuts)
        ' The profile is attached only after types and offsets are final, so the object never sees
        ' stale sizes.
        objProfile = New ObjectProfile(oInps, oOuts, oAtts)
        appObj.AttachProfile(objProfile)
    End Sub

    ''' <summary>
    ''' Works on the clone returned by templateObj.Clone and returns it. Within the attributes
    ''' section the order matters: units first, since that resets every unit-dependent attribute to
    ''' its new type's default; then the variable type; then explicit values, which overwrite those
    ''' defaults.
    ''' </summary>
    Public Overrides Function Update(ByVal templateObj As AppObject, ByVal el As System.Xml.XmlElement) As AppObject
        Dim sysName As String = Nothing, key As String = Nothing, typeAtt As BehaviorAttribute = Nothing, oUnitAttElSample As XmlNode = Nothing, oObjUpdateEl As XmlNode = Nothing, oObjProfileEl As XmlNode = Nothing
        Dim oAtt As Attribute = Nothing, sID As String = Nothing, oOrigAtts As Attributes = Nothing
        Dim NatObj As NativeObject = Nothing, objOut As Output

        ' The cast fails if the template's clone is not a NativeObject.
        NatObj = CType(templateObj.Clone, NativeObject)
        oOrigAtts = NatObj.Attributes

        For Each oObjUpdateEl In el.ChildNodes
            If oObjUpdateEl.NodeType = XmlNodeType.Comment Then Continue For

            Select Case oObjUpdateEl.Name
                Case XML_ELEM_OBJ_USERNAME
                    sysName = oObjUpdateEl.FirstChild.Value
                Case XML_ELEM_OBJ_ATTS
                    ' A units element pins the unit attribute to the given id; its current state
                    ' then supplies both the normal and the differential type ids.
                    oUnitAttElSample = oObjUpdateEl.SelectSingleNode(XML_ELEM_ATT_UNITS)
                    If Not oUnitAttElSample Is Nothing Then
                        sID = oUnitAttElSample.FirstChild.Value
                        'set units to a fixed state
                        Dim uAtt As BehaviorAttribute = oOrigAtts.RetrieveUnit
                        uAtt.SetValue(sID)
                        Dim state As String = uAtt.CurrentState().TypeID
                        Dim diffstate As String = uAtt.CurrentState().DifferentialTypeID

                        'Update units for any unit dependent attributes
                        For Each oAtt In oOrigAtts
                            ' Only unit-dependent attributes are retyped; differential ones take
                            ' the differential type id so, for example, a temperature difference
                            ' gets a different type than an absolute temperature.
                            If TypeOf oAtt Is UnitDependentAttribute Then
                                If (CType(oAtt, UnitDependentAttribute).IsDifferential) Then
                                    'Value is a differential type
                                    oAtt.Type = moTypeBuilder.Build(diffstate)
                                Else
                                    oAtt.Type = moTypeBuilder.Build(state)
                                End If
                                ' Clearing first and then assigning the default leaves no value of
                                ' the old type behind on the retyped attribute.
                                oAtt.Value = Nothing
                                oAtt.Value = oAtt.Type.GetDefault
                            End If
                        Next
                    End If
                    ''now set attribute values
                    oUnitAttElSample = Nothing
                    ' A types element sets the variable-type attribute when the object has one; if
                    ' it has none, typeAtt stays Nothing and the two helpers below do nothing but
                    ' recompute input offsets.
                    oUnitAttElSample = oObjUpdateEl.SelectSingleNode(XML_ELEM_ATT_TYPES)
                    If Not oUnitAttElSample Is Nothing Then
                        sID = oUnitAttElSample.FirstChild.Value
                        typeAtt = oOrigAtts.RetrieveType
                        If Not typeAtt Is Nothing Then typeAtt.SetValue(sID)
                    End If

                    ''set data types for all outputs with a defined typeID
                    pSetTypes(typeAtt, NatObj.Outputs)

                    'set compatibility list for all variable type inputs
                    pSetCompList(typeAtt, NatObj.Inputs, NatObj.Attributes)

                    'loop through profile and update each attribute accordingly
                    For Each oObjProfileEl In oObjUpdateEl.ChildNodes
                        ' Every other child is treated as the name of an attribute to set, with
                        ' units and types already handled above.
                        If (oObjProfileEl.Name <> XML_ELEM_ATT_TYPES And oObjProfileEl.Name <> XML_ELEM_ATT_UNITS) Then
                            Dim oAttName As String = oObjProfileEl.Name
                            Dim att As Attribute = oOrigAtts.Item(oAttName)

                            ' If reading the text or setting the value throws, for instance an
                            ' empty element or text the attribute rejects, the attribute is reset
                            ' to its default instead of stopping the update.
                            Try
                                Dim value As String = oObjProfileEl.FirstChild.Value
                                att.SetValue(value)
                            Catch ex As Exception
                                att.ResetToDefault()
                            End Try
                        End If
                    Next

                ' Each child names an output; the mere presence of the displayable attribute sets
                ' Displayable True, whatever its value, and an absent attribute leaves the cloned
                ' setting unchanged.
                Case XML_ELEM_OBJ_OUTPUTS 'this node stores any item with DisplayValue attribute value of 1
                    Dim elOutSample As XmlNode
                    For Each elOutSample In oObjUpdateEl.ChildNodes
                        objOut = CType(NatObj.Outputs, Outputs).Item(elOutSample.Name)

                        If Not elOutSample.Attributes(XML_ATT_OUT_DISPLAYABLE) Is Nothing Then
                            objOut.Displayable = True
                        End If
                    Next

                Case XML_ELEM_OBJ_KEY
                    key = oObjUpdateEl.FirstChild.Value
            End Select
        Next

        ' Assigned unconditionally, so a missing user-name or key element sets these to Nothing on
        ' the clone.
        NatObj.UserName = sysName
        NatObj.Key = key

        ' Called last, once name, key and all attribute changes are in place on the clone.
        ObjectFactory.SetObjectItemKeys(NatObj)
        Return NatObj
    End Function

#Region " Private Methods - Helpers "

    ''' <summary>
    ''' Builds an Inputs collection from XmlElement.
    ''' </summary>
    ''' <param name="oInps">Inputs collection to build</param>
    ''' <param name="oInpsEl">XmlElement containing inputs definition</param>
    Private Sub pBuildInps(ByVal oInps As Inputs, ByVal oInpsEl As XmlElement)
        Dim bMandatory As Boolean, bVisible As Boolean, bSameType As Boolean, cdbIndex As Short, sSNVTList As String = Nothing
        Dim elInp As XmlNode, sInpName As String, eType As Byte, bIsExtended As Boolean, eAttInp As XmlAttribute, elAttItem As XmlNode
        Dim oFWInfo As FWInfo, oInp As Input, index As Integer = 0

        ' Only element nodes count, so comments and whitespace neither create inputs nor advance
        ' the index.
        For Each elInp In oInpsEl.ChildNodes
            If elInp.NodeType = XmlNodeType.Element Then
                sInpName = elInp.Name
                bIsExtended = False
                bSameType = False
                ' Extended and TypeDependent flags come from XML attributes and default to False
                ' for each input; CBool accepts text such as "True" or numeric strings.
                For Each eAttInp In elInp.Attributes
                    Select Case eAttInp.Name
                        Case XML_ATT_INP_IS_EXTENDED
                            bIsExtended = CBool(eAttInp.Value)
                        Case "TypeDependent"
                            bSameType = CBool(eAttInp.Value)
                    End Select
                Next

                For Each elAttItem In elInp.ChildNodes
                    If elAttItem.NodeType = XmlNodeType.Element Then
                        Select Case elAttItem.Name
                            Case XML_ELEM_ITEM_CDB_POS
                                cdbIndex = CShort(elAttItem.FirstChild.Value)
                            Case XML_ELEM_INP_MANDATORY
                                bMandatory = CBool(elAttItem.FirstChild.Value)
                            Case XML_ELEM_INP_SNVT_LIST
                                sSNVTList = elAttItem.FirstChild.Value
                            Case XML_ELEM_ITEM_VISIBLE
                                bVisible = CBool(elAttItem.FirstChild.Value)
                        End Select
                    End If
                Next

                ' The extended flag selects which input database type is stored in the firmware
                ' info.
                If bIsExtended Then
                    eType = CByte(MLmrInputDbTypes.Extended)
                Else
                    eType = CByte(MLmrInputDbTypes.Normal)
                End If

                ' The firmware database type is fixed at 0 for inputs; the byte carries the normal
                ' or extended input kind and cdbIndex the position.
                oFWInfo = New FWInfo(CType(0, eFWDBType), eType, cdbIndex)
                oInp = New Input(sInpName, bVisible, sSNVTList, bMandatory, oFWInfo, bSameType)
                ' Indexes are 0-based in document order, e.g. three input elements get 0, 1 and 2.
                oInp.SetIndex(CShort(index))
                index += 1
                oInps.Add(oInp)

                ' Reset so an input without a position element gets 0, which pSetOffset leaves out
                ' of the offset layout.
                cdbIndex = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds an Outputs collection from XmlElement.
    ''' </summary>
    ''' <param name="oOuts">Outputs collection to build</param>
    ''' <param name="oOutsEl">XmlElement containing outputs definition</param>
    ''' <param name="bInternal">A boolean flag indicating if it needs to add internal variables also</param>
    Private Sub pBuildOuts(ByVal oOuts As Outputs, ByVal oOutsEl As XmlElement, ByVal bInternal As Boolean)
        ' outPosition defaults to -1 for outputs with no sharing-offset element.
        Dim sSNVTId As String = Nothing, disp As Boolean, eType As eFWDBType, outPosition As Short = -1, ddbPosition As Short
        Dim elData As XmlNode, elOut As XmlNode, sOutName As String, eAttOut As XmlAttribute, oFWInfo As FWInfo, oOut As Output, disp_writable As Boolean
        Dim power_saved As Boolean, bSameType As Boolean
        Dim typeObj As JALBERIO.Common.Types.Type, outputIndex As Integer = 0
        Dim Value As Short

        For Each elOut In oOutsEl.ChildNodes
            If elOut.NodeType = XmlNodeType.Element Then
                disp_writable = False
                power_saved = False
                bSameType = False
                sOutName = elOut.Name
                outPosition = -1
                For Each eAttOut In elOut.Attributes
                    Select Case eAttOut.Name
                        Case XML_ATT_OUT_DISP_WRITABLE
                            disp_writable = CBool(eAttOut.Value)
                        Case XML_ATT_OUT_POWER_SAVED
                            power_saved = CBool(eAttOut.Value)
                        Case "TypeDependent"
                            bSameType = CBool(eAttOut.Value)
                    End Select
                Next

                ' The display, SNVT and alarm position elements each set both the position and the
                ' database type, so if several appear the last one wins.
                For Each elData In elOut.ChildNodes
                    If elData.NodeType = XmlNodeType.Element Then
                        Select Case elData.Name
                            Case XML_ELEM_ITEM_SNVT_ID
                                sSNVTId = elData.FirstChild.Value
                            Case XML_ELEM_OUT_DDB_POS
                                ddbPosition = CShort(elData.FirstChild.Value)
                                eType = CType(MLmrOutputDbTypes.Display, eFWDBType)
                            Case XML_ELEM_OUT_SHARING_OFFSET
                                outPosition = CShort(elData.FirstChild.Value)
                            Case XML_ELEM_OUT_SDB_POS
                                ddbPosition = CShort(elData.FirstChild.Value)
                                eType = CType(MLmrOutputDbTypes.SNVT, eFWDBType)
                            Case XML_ELEM_OUT_ADB_POS
                                ddbPosition = CShort(elData.FirstChild.Value)
                                eType = CType(MLmrOutputDbTypes.Alarm, eFWDBType)
                            Case XML_ELEM_ITEM_VISIBLE
                                disp = CBool(elData.FirstChild.Value)
                        End Select
                    End If
                Next
                ' The partial-result output is skipped entirely and does not consume an output
                ' index.
                If Not sOutName = PLC_PARTIAL_RESULT_NAME Then
                    ' The size in bytes comes from the type builder for the SNVT id and is
                    ' narrowed to a Byte for the firmware info.
                    Value = moTypeBuilder.GetSize(sSNVTId)
                    oFWInfo = New FWInfo(eType, CByte(Value), ddbPosition, outPosition)
                    typeObj = moTypeBuilder.Build(sSNVTId)
                    oOut = New Output(sOutName, typeObj, disp, oFWInfo, bInternal, disp_writable, bSameType)
                    ' Key and offset start empty; real offsets are assigned later by pSetOffset.
                    oOut.Key = ""
                    oOut.Offset = 0
                    oOut.SetIndex(CShort(outputIndex))
                    outputIndex += 1
                    oOuts.Add(oOut)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loops thru inputs and updates compatibility lists for any variable type inputs.
    ''' </summary>
    ''' <param name="behavAtt">Behavior attribute which contains new variable type value.</param>
    ''' <param name="inps">Inputs collection of the object.</param>
    Private Sub pSetCompList(ByVal behavAtt As BehaviorAttribute, ByVal inps As Inputs, ByVal atts As Attributes)
        ' With no inputs nothing is done; otherwise offsets are recomputed even when behavAtt is
        ' Nothing.
        If Not inps Is Nothing Then
            For Each oInp As Input In inps
                If oInp.TypeChangeable Then
                    ' The list is keyed by the attribute value as a Single turned to text, e.g. a
                    ' value of 3 gives "3".
                    If Not behavAtt Is Nothing Then oInp.UpdateCompatibilityList(behavAtt.Value.ToSingle.ToString)
                End If
            Next
            Me.pSetOffset(inps, atts)
        End If
    End Sub

    ''' <summary>
    ''' Updates types for all types which are dependent on variable types
    ''' </summary>
    ''' <param name="typeAtt">Variable type attribute</param>
    ''' <param name="outs">Outputs collection of the object</param>
    Private Sub pSetTypes(ByVal typeAtt As BehaviorAttribute, ByVal outs As Outputs)
        ' Builds one Type from the type attribute's current state and applies it to every
        ' type-changeable output; because sizes may change, output offsets are recomputed
        ' afterwards.
        If Not typeAtt Is Nothing AndAlso Not outs Is Nothing Then
            Dim tstring As String = CType(typeAtt.CurrentState().Value, String)
            Dim tType As JALBERIO.Common.Types.Type = moTypeBuilder.Build(tstring)
            For Each oOut As Output In outs
                If oOut.TypeChangeable Then
                    oOut.UpdateType(tType)
                End If
            Next
            Me.pSetOffset(outs)
        End If
    End Sub
#End Region

#Region " Setting Offset Methods "
    ''' <summary>
    ''' Sets offset values of both input and output databases
    ''' </summary>
    Private Sub pSetOffset(ByVal inps As Inputs, ByVal atts As Attributes)
        ' Places inputs and attributes into one array by their 1-based firmware position, then
        ' assigns offsets as the running total of sizes in position order. Example: an input at
        ' position 1 of size 2, an attribute at 2 of size 4 and an input at 3 of size 1 get
        ' offsets 0, 2 and 6.
        Dim lastInpsIndex As Integer, numItems As Integer, aItems() As ObjectItem, index As Integer, item As ObjectItem, offset As Short, att As Attribute

        ' The array length is the input count plus the attributes that have firmware info, so
        ' every position must lie between 1 and that length.
        If Not inps Is Nothing Then lastInpsIndex = inps.Count Else lastInpsIndex = 0
        If Not atts Is Nothing Then
            For Each att In atts
                If Not att.FWInfo Is Nothing Then numItems += 1
            Next
        End If

        ' With no inputs and no firmware attributes this gives an empty array and the offset loop
        ' does nothing.
        ReDim aItems(lastInpsIndex + numItems - 1)
        If Not inps Is Nothing Then
            For Each item In inps
                ' Items with position 0 or below are left out of the layout and their offsets are
                ' not touched.
                If item.FWInfo.Position > 0 Then aItems(item.FWInfo.Position - 1) = item
            Next
        End If
        If Not atts Is Nothing Then
            For Each item In atts
                If Not item.FWInfo Is Nothing Then
                    If item.FWInfo.Position > 0 Then
                        aItems(item.FWInfo.Position - 1) = item ''need to substract 1 since in the list, counting starts at 1
                    End If
                End If
            Next
        End If

        'loop through list and set offsets
        offset = 0
        ' Empty slots are skipped, so a gap in positions adds nothing to the running offset.
        For index = 0 To aItems.GetLength(0) - 1
            item = aItems(index)
            If Not item Is Nothing Then
                item.FWInfo.SetOffset(offset)
                offset += item.FWInfo.Size
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets DB offsets and endian modes for all outputs
    ''' </summary>
    Private Sub pSetOffset(ByVal outs As Outputs)
        ' Each output database type is laid out separately; the counters size each per-type array
        ' and the minimum positions start at 1.
        Dim lastDPIndex As Integer = 1, lastAPIndex As Integer = 1, lastSPIndex As Integer = 1, numDP As Integer, numSP As Integer, numAP As Integer

        If Not outs Is Nothing Then
            'count number of each type of database
            For Each oOut As Output In outs
                If oOut.FWInfo.Type = CType(MLmrOutputDbTypes.Display, eFWDBType) Then
                    numDP += 1
                    ' Math.Min over all outputs of this type gives 1 when every position is 1 or
                    ' more and the lowest position otherwise; that is passed as startIndex.
                    lastDPIndex = Math.Min(oOut.FWInfo.Position, lastDPIndex)
                ElseIf oOut.FWInfo.Type = CType(MLmrOutputDbTypes.SNVT, eFWDBType) Then
                    numSP += 1
                    lastSPIndex = Math.Min(oOut.FWInfo.Position, lastSPIndex)
                ElseIf oOut.FWInfo.Type = CType(MLmrOutputDbTypes.Alarm, eFWDBType) Then
                    numAP += 1
                    lastAPIndex = Math.Min(oOut.FWInfo.Position, lastAPIndex)
                End If
            Next

            ' Each database starts its own offsets at 0, so a display output and an SNVT output
            ' can both have offset 0.
            pSetOffsetOuts(outs, CType(MLmrOutputDbTypes.Display, eFWDBType), numDP, lastDPIndex)
            pSetOffsetOuts(outs, CType(MLmrOutputDbTypes.SNVT, eFWDBType), numSP, lastSPIndex)
            pSetOffsetOuts(outs, CType(MLmrOutputDbTypes.Alarm, eFWDBType), numAP, lastAPIndex)
        End If
    End Sub

    ''' <summary>
    ''' Uses 1-based positions when startIndex is 1 and treats positions as 0-based otherwise.
    ''' Example: display outputs at positions 1, 2 and 3 with sizes 2, 2 and 4 get offsets 0, 2 and
    ''' 4.
    ''' </summary>
    Private Sub pSetOffsetOuts(ByVal outs As Outputs, ByVal dbType As eFWDBType, ByVal numOuts As Integer, ByVal startIndex As Integer)
        Dim tOuts As Output(), tOut As Output, offset As Short, index As Integer
        If numOuts > 0 Then
            ' The array holds exactly numOuts slots, so this type's positions must form an
            ' unbroken run that fits it.
            ReDim tOuts(numOuts - 1)
            For Each tOut In outs
                If tOut.FWInfo.Type = dbType Then
                    If Not startIndex = 1 Then
                        tOuts(tOut.FWInfo.Position) = tOut
                    Else
                        tOuts(tOut.FWInfo.Position - 1) = tOut
                    End If
                End If
            Next

            'loop through list and set offsets
            offset = 0
            For index = 0 To tOuts.GetLength(0) - 1
                tOut = tOuts(index)
                ' Every slot is used without a Nothing check, so each position in the run must be
                ' filled by one output.
                tOut.FWInfo.SetOffset(offset)
                offset += tOut.FWInfo.Size
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Structure to hold FW transaction time and attribute for sorting purposes
    ''' </summary>
    Public Structure TempAtt
        ''' <summary>
        ''' Pairs an attribute with an integer index; the constructor only copies both values in.
        ''' </summary>
        Public moAtt As Attribute
        Public miIndex As Integer
        Public Sub New(ByVal att As Attribute, ByVal index As Integer)
            moAtt = att
            miIndex = index
        End Sub
    End Structure

End Class
End Namespace
