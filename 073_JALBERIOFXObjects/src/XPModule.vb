' Builds an in-memory model of one I/O module from its XML description file: how many analog and
' binary inputs and outputs it has, plus the attributes and type references of each point.
' XPModule's constructor drives the work, calling pLoadSignalTypes and pLoadAtts (which calls
' pBuildAtts) once per section or point. The points are stored in XPPoints collections. The input
' points and output points can later produce their Output or Input objects for the firmware data
' bases through CreateOutput and CreateInput. pLoadAtts passes the type ID and component list to
' the point constructors through module fields, so it must run before each point is built.
Imports System.Xml
Imports JALBERIO.Common.Types

Imports JALBERIO.Common.Types.Signals
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Objects

    ''' <summary>
    ''' Holds one module's points in three collections: all points in creation order (AI, AO, DI,
    ''' DO), input points only, and output points only.
    ''' </summary>
    <Serializable()> Public Class XPModule
#Region "Local Constants"
        Private Const XML_ELEM_OBJ_AI As String = "AI"
        Private Const XML_ELEM_OBJ_AO As String = "AO"
        Private Const XML_ELEM_OBJ_DI As String = "DI"
        Private Const XML_ELEM_OBJ_DO As String = "DO"
        Private Const XML_ELEM_OBJ_ATTS As String = "Attributes"
        Private Const XML_ELEM_OBJ_INREFS As String = "InReferences"
        Private Const XML_ELEM_OBJ_OUTREFS As String = "OutReferences"

        Private Const XML_ELEM_ITEM_SNVT_ID As String = "SNVTType"
        Private Const XML_ELEM_ATT_DEFAULT_VALUE As String = "DefaultValue"
        Private Const XML_ELEM_ATT_MIN As String = "Min"
        Private Const XML_ELEM_ATT_MAX As String = "Max"

        ''' <summary>
        ''' Point names are built as prefix + running index + suffix, for example "Analog (" &amp;
        ''' "7" &amp; ") Value".
        ''' </summary>
        Private Const XPPOINT_NAME_ANALOG As String = "Analog ("
        Private Const XPPOINT_NAME_BINARY As String = "Binary ("
        Private Const XPPOINT_NAME_VALUE As String = ") Value"

        ''' <summary>
        ''' Names of root-level XML sections listing the signal types for the analog inputs and the
        ''' analog outputs.
        ''' </summary>
        Private Const AIPOINTS_SIGNAL_SETUP As String = "AISetup"
        Private Const AOPOINTS_SIGNAL_SETUP As String = "AOSetup"

        ''' <summary>
        ''' Module name for which a SignalTypes collection is created up front, so SignalTypes is
        ''' non-Nothing even when its file has no setup sections.
        ''' </summary>
        Private Const XTXP_ANALOG_MODULE As String = "XP102"

#End Region
#Region "Local Variables"
        Private msName As String
        Private mbtNumAIs As Byte
        Private mbtNumAOs As Byte
        Private mbtNumDIs As Byte
        Private mbtNumDOs As Byte
        Private moInputs As XPPoints
        Private moOutputs As XPPoints
        ''' <summary>
        ''' Same point objects as moInputs and moOutputs, in one combined list.
        ''' </summary>
        Private moPoints As XPPoints
        Private msInRef As String
        Private msOutRef As String

        ''' <summary>
        ''' Excluded from serialization, so after deserialization this field is Nothing.
        ''' </summary>
        <NonSerialized()> Private moTypeBuilder As TypeBuilderEx

        ' Added for proper config data base generation
        Private msCompList As String ' to support CreateInput operation, which takes complist as string kind of argument
        ''' <summary>
        ''' Written by pLoadAtts as a side effect and read by the constructor for the next input
        ''' point; if a section lacks the value, the previous one carries over.
        ''' </summary>
        Private msTypeID As String ' Used for get the type info from TypeBuilder
        ''' <summary>
        ''' Running number used in point names; it starts at the index argument and is shared across
        ''' all four point kinds.
        ''' </summary>
        Private msNameIndex As Integer

        ''' <summary>
        ''' Stays Nothing unless the module is the XP102 or a setup section supplies at least one
        ''' signal type.
        ''' </summary>
        Private moSignalTypes As SignalTypes
#End Region

        ''' -------------------------------------------------------------------------
        ''' <summary>
        '''     Constructor for XPB object.
        ''' </summary>
        ''' -------------------------------------------------------------------------
        Public Sub New(ByVal name As String, ByVal path As String, ByVal NumAIs As Byte, ByVal NumAOs As Byte, ByVal NumDIs As Byte, ByVal NumDOs As Byte, ByVal tb As TypeBuilderEx, ByVal index As Integer)
            Dim filename As String
            Dim sName As String
            Dim indx As Integer
            Dim xATT As XPPointAttributes
            Dim xAI As XPInputPoint
            Dim intIndex2 As Integer
            Dim xATT2 As XPPointAttributes
            Dim xAO As XPOutputPoint
            Dim intIndex3 As Integer
            Dim xATT3 As XPPointAttributes
            Dim xDI As XPInputPoint
            Dim intIndex4 As Integer
            Dim xATT4 As XPPointAttributes
            Dim xDO As XPOutputPoint

            ' The constructor builds points in the fixed order AI, AO, DI, DO, using one running
            ' name index. For example, index 5 with 2 AIs, 1 AO and 1 DI yields "analog (5)
            ' value", "Analog (6) Value", "Analog (7) Value" and "Binary (8) Value".
            msName = name
            moTypeBuilder = tb

            ' path must end with a separator; for example path "cfg\" and name "XP15" give
            ' "cfg\XP15\XP15.xml".
            filename = path & name & "\" & name & ".xml"

            If name = XTXP_ANALOG_MODULE Then
                moSignalTypes = New SignalTypes()
            End If

            msNameIndex = index
            mbtNumAIs = NumAIs
            mbtNumAOs = NumAOs
            mbtNumDIs = NumDIs
            mbtNumDOs = NumDOs
            moInputs = New XPPoints
            moOutputs = New XPPoints
            moPoints = New XPPoints

            ' Signal types are loaded once per section, but attributes are loaded again for every
            ' point, so each point gets its own attribute collection.
            If NumAIs > 0 Then
                ' Added for proper config data base generation
                pLoadSignalTypes(filename, XML_ELEM_OBJ_AI)
                For indx = 0 To NumAIs - 1
                    ' Must come before the XPInputPoint constructor, because this call refreshes
                    ' msTypeID, which is passed to that constructor.
                    xATT = pLoadAtts(filename, XML_ELEM_OBJ_AI)
                    sName = XPPOINT_NAME_ANALOG & msNameIndex.ToString & XPPOINT_NAME_VALUE

                    ' Added for XP15 Analog Outputs Issue
                    If indx = 0 Then
                        ' Only the first analog input of the module gets an all-lowercase name.
                        sName = sName.ToLower
                    End If

                    xAI = New XPInputPoint(sName, xATT, msTypeID, ePortType.Analog, moTypeBuilder, msName)
                    ' ObjIndex is 1-based and counts within one point kind, not across the module.
                    xAI.ObjIndex = indx + 1
                    moInputs.Add(xAI)
                    moPoints.Add(xAI)

                    ' Incremented this base point index, AI and AO are numbered sequentially for each module
                    msNameIndex = msNameIndex + 1
                Next
            End If

            If NumAOs > 0 Then
                ' Added for proper config data base generation
                pLoadSignalTypes(filename, XML_ELEM_OBJ_AO)
                For intIndex2 = 0 To NumAOs - 1
                    xATT2 = pLoadAtts(filename, XML_ELEM_OBJ_AO)
                    sName = XPPOINT_NAME_ANALOG & msNameIndex.ToString & XPPOINT_NAME_VALUE
                    ' msCompList was just set by pLoadAtts from this AO section's InReferences.
                    xAO = New XPOutputPoint(sName, xATT2, msCompList, ePortType.Analog, msName)
                    xAO.ObjIndex = intIndex2 + 1
                    moOutputs.Add(xAO)
                    moPoints.Add(xAO)
                    ' Incremented this base point index, AI and AO are numbered sequentially for each module
                    msNameIndex = msNameIndex + 1
                Next
            End If
            ' Binary sections load attributes and references only; no signal types are read for DI
            ' or DO.
            If NumDIs > 0 Then
                For intIndex3 = 0 To NumDIs - 1
                    xATT3 = pLoadAtts(filename, XML_ELEM_OBJ_DI)
                    sName = XPPOINT_NAME_BINARY & msNameIndex.ToString & XPPOINT_NAME_VALUE
                    xDI = New XPInputPoint(sName, xATT3, msTypeID, ePortType.Digital, moTypeBuilder, msName)
                    xDI.ObjIndex = intIndex3 + 1
                    moInputs.Add(xDI)
                    moPoints.Add(xDI)
                    ' Incremented this base point index, DI and DO are numbered sequentially for each module
                    msNameIndex = msNameIndex + 1
                Next
            End If
            If NumDOs > 0 Then
                For intIndex4 = 0 To NumDOs - 1
                    xATT4 = pLoadAtts(filename, XML_ELEM_OBJ_DO)
                    sName = XPPOINT_NAME_BINARY & msNameIndex.ToString & XPPOINT_NAME_VALUE
                    xDO = New XPOutputPoint(sName, xATT4, msCompList, ePortType.Digital, msName)
                    xDO.ObjIndex = intIndex4 + 1
                    moOutputs.Add(xDO)
                    moPoints.Add(xDO)
                    ' Incremented this base point index, DI and DO are numbered sequentially for each module
                    msNameIndex = msNameIndex + 1
                Next
            End If
        End Sub
        ''' <summary>
        ''' Loads the file again on every call and returns the attributes of the named section (AI,
        ''' AO, DI or DO). A missing or empty section gives an empty collection. It also sets
        ''' msTypeID for input sections and msCompList for output sections.
        ''' </summary>
        Private Function pLoadAtts(ByVal filename As String, ByVal IOtype As String) As XPPointAttributes
            Dim xatts As New XPPointAttributes
            Dim attsEl As XmlElement
            Dim xmlDoc As New XmlDocument
            Dim n As XmlNode

            xmlDoc.Load(filename)
            Dim xmlEl As XmlElement = xmlDoc.DocumentElement()
            ' Looks for a direct child of the root with the section name; the result is Nothing
            ' when that child is absent.
            xmlEl = xmlEl.SelectSingleNode(IOtype)
            If Not xmlEl Is Nothing AndAlso xmlEl.ChildNodes.Count > 0 Then

                attsEl = xmlEl.SelectSingleNode(XML_ELEM_OBJ_ATTS)
                If Not attsEl Is Nothing AndAlso attsEl.ChildNodes.Count > 0 Then
                    pBuildAtts(xatts, attsEl)
                End If

                ' For input sections, the type ID is the text of a "Value" child under
                ' OutReferences; if there are several, the last one wins.
                If xmlEl.Name = XML_ELEM_OBJ_AI Or xmlEl.Name = XML_ELEM_OBJ_DI Then
                    attsEl = xmlEl.SelectSingleNode(XML_ELEM_OBJ_OUTREFS)
                    For Each n In attsEl.ChildNodes
                        If n.Name = "Value" Then
                            msTypeID = n.FirstChild.Value
                        End If
                    Next
                End If

                If xmlEl.Name = XML_ELEM_OBJ_AO Or xmlEl.Name = XML_ELEM_OBJ_DO Then
                    attsEl = xmlEl.SelectSingleNode(XML_ELEM_OBJ_INREFS)

                    ' Added for proper DDB\dbase generation
                    msCompList = attsEl.FirstChild.FirstChild.Value
                End If
            End If

            Return xatts
        End Function
        ' Added for proper config data base generation
        ' Add signal Types to SigalTypes collection
        Private Sub pLoadSignalTypes(ByVal filename As String, ByVal IOtype As String)
            ' Adds one signal type per child element of the root-level AISetup or AOSetup section,
            ' building it from the element's name. Any other IOtype does nothing.
            Dim xatts As New XPPointAttributes
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(filename)
            Dim xmlEl As XmlElement = xmlDoc.DocumentElement()

            Dim signalTypeEl As XmlElement
            If IOtype = XML_ELEM_OBJ_AI Then
                signalTypeEl = xmlEl.SelectSingleNode(AIPOINTS_SIGNAL_SETUP)
                If Not signalTypeEl Is Nothing Then
                    Dim signalTypeItem As XmlNode
                    For Each signalTypeItem In signalTypeEl.ChildNodes
                        ' The child element's tag name, not its text, identifies the signal to
                        ' build.
                        Dim signal As AnalogType = moTypeBuilder.BuildSignal(signalTypeItem.Name)
                        If moSignalTypes Is Nothing Then
                            moSignalTypes = New SignalTypes()
                        End If
                        moSignalTypes.Add(signal)
                    Next
                End If
            ElseIf IOtype = XML_ELEM_OBJ_AO Then
                signalTypeEl = xmlEl.SelectSingleNode(AOPOINTS_SIGNAL_SETUP)
                If Not signalTypeEl Is Nothing Then
                    Dim signalTypeItem As XmlNode
                    For Each signalTypeItem In signalTypeEl.ChildNodes
                        Dim signal As AnalogType = moTypeBuilder.BuildSignal(signalTypeItem.Name)
                        If moSignalTypes Is Nothing Then
                            moSignalTypes = New SignalTypes()
                        End If
                        moSignalTypes.Add(signal)
                    Next
                End If
            End If

            Return
        End Sub
        ''' <summary>
        ''' Turns each child element of an Attributes section into one StandardAttribute named after
        ''' that element. SNVTType, DefaultValue, Min and Max are read from the element's children,
        ''' and unknown children are ignored.
        ''' </summary>
        Private Sub pBuildAtts(ByVal xpPointAttrs As XPPointAttributes, ByVal AttsEl As XmlElement)
            Dim fwinfo As FWInfo
            Dim type As JALBERIO.Common.Types.Type
            Dim attName As String
            Dim defValue As String = Nothing
            Dim SNVT_Val As String
            Dim maxvalue As Integer
            Dim minvalue As Integer
            Dim pointAtt As StandardAttribute
            Dim el1, el2 As XmlNode

            For Each el1 In AttsEl.ChildNodes
                attName = el1.Name
                type = Nothing
                defValue = Nothing

                ' Reset for each attribute so that one attribute's range cannot leak into the
                ' next.
                maxvalue = 0
                minvalue = 0

                For Each el2 In el1.ChildNodes
                    Select Case el2.Name
                        Case XML_ELEM_ITEM_SNVT_ID
                            SNVT_Val = el2.FirstChild.Value
                            ' The type is resolved through the type builder from the SNVT
                            ' identifier text.
                            type = moTypeBuilder.Build(SNVT_Val)
                        Case XML_ELEM_ATT_DEFAULT_VALUE
                            defValue = el2.FirstChild.Value
                        Case XML_ELEM_ATT_MAX
                            ' Non-numeric text makes this Integer conversion throw.
                            maxvalue = CType(el2.FirstChild.Value, Integer)
                        Case XML_ELEM_ATT_MIN
                            minvalue = CType(el2.FirstChild.Value, Integer)
                    End Select
                Next

                ' The configuration data base entry is sized by the attribute type's length, at
                ' position 0.
                fwinfo = New FWInfo(JALBERIO.Common.Objects.eFwDBType.CDB, type.Length, 0)

                ' Equal bounds, including the case where both are absent (0 and 0), produce an
                ' attribute without a range; Min 0 and Max 100 produce a ranged one.
                If maxvalue = minvalue Then
                    pointAtt = New StandardAttribute(attName, type, True, fwinfo)
                Else
                    pointAtt = New StandardAttribute(attName, type, True, fwinfo, minvalue, maxvalue)
                End If
                ' defValue is Nothing when the element had no DefaultValue child.
                pointAtt.SetDefault(defValue)

                If Not pointAtt Is Nothing Then
                    xpPointAttrs.Add(pointAtt)
                End If
            Next
        End Sub

        ' Added for proper config data base generation
        Public ReadOnly Property SignalTypes() As SignalTypes
            Get
                Return moSignalTypes
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property
        Public ReadOnly Property NumAIs() As Byte
            Get
                Return mbtNumAIs
            End Get
        End Property
        Public ReadOnly Property NumAOs() As Byte
            Get
                Return mbtNumAOs
            End Get
        End Property
        Public ReadOnly Property NumDIs() As Byte
            Get
                Return mbtNumDIs
            End Get
        End Property
        Public ReadOnly Property NumDOs() As Byte
            Get
                Return mbtNumDOs
            End Get
        End Property
        Public ReadOnly Property XPPoints() As XPPoints
            Get
                Return moPoints
            End Get
        End Property
        Public ReadOnly Property XPInputPoints() As XPPoints
            Get
                Return moInputs
            End Get
        End Property
        Public ReadOnly Property XPOutputPoints() As XPPoints
            Get
                Return moOutputs
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Typed list of XPPoint built on CollectionBase; the items keep the order in which they were
    ''' added.
    ''' </summary>
    <Serializable()> Public Class XPPoints
        Inherits CollectionBase
        Public Sub Add(ByVal point As XPPoint)
            InnerList.Add(point)
        End Sub
        ''' <summary>
        ''' Same value as Count, for callers that use Length.
        ''' </summary>
        Public ReadOnly Property Length() As Integer
            Get
                Return InnerList.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Integer) As XPPoint
            Get
                Return CType(InnerList.Item(Index), XPPoint)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Common data of one module point: name, direction, analog or digital kind, attributes, owning
    ''' module name and numbering fields.
    ''' </summary>
    <Serializable()> Public Class XPPoint
#Region "Local Constants"
        Protected Const XTXP_CDB_FIXED_DIM As Int16 = 25
        Protected Const XTXP_CDB_FIXED_NUM_FIELDS As Int16 = 18
#End Region
#Region "Local Variables"
        Private msName As String
        Protected msDirection As eDirection
        Private mePointType As ePortType
        Private moAttributes As XPPointAttributes
        Private moAppIndex As Integer = 0
        Private moObjIndex As Integer = 0
        Private sSwPortName As String
        Private moModuleName As String
#End Region
        ''' <summary>
        ''' This overload leaves the name Nothing until SetName is called.
        ''' </summary>
        Public Sub New(ByVal atts As XPPointAttributes, ByVal direction As eDirection, ByVal pType As ePortType, ByVal modname As String)
            moAttributes = atts
            msDirection = direction
            mePointType = pType
            moModuleName = modname
        End Sub
        Public Sub New(ByVal Name As String, ByVal modname As String, ByVal atts As XPPointAttributes, ByVal direction As eDirection, ByVal pType As ePortType)
            msName = Name
            moAttributes = atts
            msDirection = direction
            mePointType = pType
            moModuleName = modname
        End Sub
        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property
        Public ReadOnly Property Direction() As eDirection
            Get
                Return msDirection
            End Get
        End Property
        Public ReadOnly Property PointType() As ePortType
            Get
                Return mePointType
            End Get
        End Property
        Public ReadOnly Property PointAttributes() As XPPointAttributes
            Get
                Return moAttributes
            End Get
        End Property
        Public ReadOnly Property ModuleName() As String
            Get
                Return moModuleName
            End Get
        End Property
        ''' <summary>
        ''' Lets code in the same assembly rename a point after construction.
        ''' </summary>
        Friend Sub SetName(ByVal name As String)
            msName = name
        End Sub
        Public Property SwPortName() As String
            Get
                Return sSwPortName
            End Get
            Set(ByVal Value As String)
                sSwPortName = Value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 0; nothing in this class sets it beyond the setter.
        ''' </summary>
        Public Property AppIndex() As Integer
            Get
                Return moAppIndex
            End Get
            Set(ByVal Value As Integer)
                moAppIndex = Value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 0; XPModule sets it to the point's 1-based position within its kind.
        ''' </summary>
        Public Property ObjIndex() As Integer
            Get
                Return moObjIndex
            End Get
            Set(ByVal Value As Integer)
                moObjIndex = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Input point that keeps a type ID and a type builder so that CreateOutput can build its
    ''' Output object later.
    ''' </summary>
    <Serializable()> Public Class XPInputPoint
        Inherits XPPoint
#Region "Local Variables"
        Private moOutput As Output
        Private msTypeID As String
        ' Added for proper config data base generation
        Private oVarType As JALBERIO.Common.Types.Type
        Private oFWInfo As FWInfo
        ''' <summary>
        ''' A separate field from the base class's point type; PointType returns the base value,
        ''' which is set from the same argument.
        ''' </summary>
        Private mePointType As ePortType
        ''' <summary>
        ''' Not serialized, so CreateOutput needs the instance built with a live type builder.
        ''' </summary>
        <NonSerialized()> Private moTypeBuilder As TypeBuilderEx

#End Region
        ' Added for lonworks varibale length
        Public Sub New(ByVal name As String, ByVal atts As XPPointAttributes, ByVal typeID As String, ByVal type As ePortType, ByVal typeBuilder As TypeBuilderEx, ByVal modname As String)
            ' The base constructor fixes the direction as Input.
            MyBase.New(name, modname, atts, eDirection.Input, type)
            msTypeID = typeID
            mePointType = type
            moTypeBuilder = typeBuilder
        End Sub

        ' Added for proper config data base generation
        Public Sub CreateOutput(ByVal aliasName As String, ByVal pos As Short, ByVal DDBoffset As Integer)
            ' Without an alias, the output takes the point's own name.
            If aliasName Is Nothing Then
                aliasName = Me.Name
            End If

            ' The DDB entry length is the built type's Length, converted to Byte.
            oVarType = moTypeBuilder.Build(Me.msTypeID)
            oFWInfo = New FWInfo(JALBERIO.Common.Objects.eFwDBType.DDB, CByte(oVarType.Length), pos)
            ' Moved here. Should be called only when DDB needs to be generated
            oFWInfo.SetOffset(DDBoffset)
            ' The type is built again here from the same type ID for the Output object.
            moOutput = New Output(aliasName, moTypeBuilder.Build(msTypeID), True, oFWInfo, False, False, True)
        End Sub

        ''' <summary>
        ''' Nothing until CreateOutput has run.
        ''' </summary>
        Public ReadOnly Property Output() As Output
            Get
                Return moOutput
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Output point that keeps its component list so that CreateInput can build its Input object
    ''' later.
    ''' </summary>
    <Serializable()> Public Class XPOutputPoint
        Inherits XPPoint
#Region "Local Variables"
        ''' <summary>
        ''' Fixed CDB entry sizes: 2 for digital points and 3 for analog points.
        ''' </summary>
        Private Const CDB_INPUTS_SIZE As Byte = 2
        Private Const CDB_INPUTS_SIZE_EXTD As Byte = 3

        Private moInput As Input
        Private oFWInfo As FWInfo
        Private mType As ePortType
        Private mePointType As ePortType
        Private mCompList As String
        Private CDBoffset As Integer
#End Region
        Public Sub New(ByVal name As String, ByVal atts As XPPointAttributes, ByVal compList As String, ByVal type As ePortType, ByVal modname As String)
            MyBase.New(name, modname, atts, eDirection.Output, type)

            ' Added for proper config data base generation
            mType = type
            ' The component list string is passed unchanged into the Input that CreateInput
            ' builds.
            mCompList = compList
        End Sub

        ' Added for proper config data base generation
        Public Sub CreateInput(ByVal aliasName As String, ByVal pos As Short, ByVal CDBoffset As Integer)
            If aliasName Is Nothing Then
                aliasName = Me.Name
            End If

            ' For example, an analog point at pos 4 gets a CDB entry of size 3, and a digital one
            ' gets size 2.
            If mType = ePortType.Analog Then
                oFWInfo = New FWInfo(JALBERIO.Common.Objects.eFwDBType.CDB, CDB_INPUTS_SIZE_EXTD, pos)
            Else
                oFWInfo = New FWInfo(JALBERIO.Common.Objects.eFwDBType.CDB, CDB_INPUTS_SIZE, pos)
            End If

            ' Moved here. Should be called only when DDB needs to be generated
            oFWInfo.SetOffset(CDBoffset)
            ' Nothing is kept in moInput until this line runs, so the Input property returns
            ' Nothing before CreateInput is called.
            moInput = New Input(aliasName, True, mCompList, False, oFWInfo, False)
        End Sub

        Public ReadOnly Property Input() As Input
            Get
                Return moInput
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Typed list of StandardAttribute that can be indexed by position or looked up by name.
    ''' </summary>
    <Serializable()> Public Class XPPointAttributes
        Inherits CollectionBase
        Public Sub Add(ByVal pointAtt As StandardAttribute)
            InnerList.Add(pointAtt)
        End Sub
        Default Public ReadOnly Property Item(ByVal Index As Integer) As StandardAttribute
            Get
                Return CType(InnerList.Item(Index), StandardAttribute)
            End Get
        End Property
        ''' <summary>
        ''' Linear search by exact Name; with duplicates, the first one added is returned.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal sName As String) As StandardAttribute
            Get
                Dim obj As Object
                Dim selAtt As StandardAttribute

                For Each obj In InnerList
                    selAtt = DirectCast(obj, StandardAttribute)
                    If selAtt.Name = sName Then
                        Return selAtt
                    End If
                Next

                ' Reached when no attribute has the given name, including when the collection is
                ' empty.
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
