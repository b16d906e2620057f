' Builds room-sensor objects from XML and defines the output and attribute item types they use.
' CreateInstance reads two fixed integers into an FwDimension for a new RoomSensorObject.
' CreateProfile runs the base profile first, then rebuilds the inputs, outputs and attributes in
' XML order, replacing matching position-zero items with N2-aware variants that carry object
' number, attribute number, polling mode and writing mode. Update runs after that: it copies raw
' references and regions from imported XML into those variants and flags them connected, so each
' listed output must already be a RoomSensorOutput.
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Objects
    Class RoomSensorObjectFactory
        Inherits NativeObjectFactory

        ''' <summary>
        ''' Names of child elements read by CreateInstance; each must exist and hold text, otherwise
        ''' FirstChild or Value is reached on Nothing and throws.
        ''' </summary>
        Const XML_ELEM_OBJ_FIXED_DDB As String = "FixedDDB"
        Const XML_ELEM_OBJ_FIXED_SHDB As String = "FixedSHDB"

        Const XML_NODE_REFERENCE As String = "Reference"
        Const XML_NODE_N2_REGION As String = "N2Region"

        ''' <summary>
        ''' Attribute names read from every matched reference node; a missing attribute makes
        ''' Attributes(...) return Nothing and the following .Value throws.
        ''' </summary>
        Const XML_ATTR_ATTRIBUTE_NUM As String = "AttributeNumber"
        Const XML_ATTR_N2_OBJ_NUM As String = "N2ObjNumber"
        Const XML_ATTR_POLLING_MODE As String = "PollingMode"
        Const XML_ATTR_WRITING_MODE As String = "WritingMode"

        ''' <summary>
        ''' Public Constructor.
        ''' </summary>
        ''' <param name="path">The path to the FBP resources</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub

        ''' <summary>
        ''' Public Constructor. The use of typeBuilder can help to speedup the performances during the compilation process.
        ''' </summary>
        ''' <param name="path">The path to the FBP resources</param>
        ''' <param name="typeBuilder">The typebuilder for the current project</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal path As String, ByVal typeBuilder As Types.TypeBuilderEx)
            MyBase.New(path, typeBuilder)
        End Sub

        ''' <summary>
        ''' The base result supplies name, description, icon, ids and category; only the dimension
        ''' is added here, from the FixedDDB and FixedSHDB texts.
        ''' </summary>
        Public Overrides Function CreateInstance(ByVal swID As String, ByVal el As System.Xml.XmlElement) As AppObject
            Dim nO As NativeObject = CType(MyBase.CreateInstance(swID, el), NativeObject)
            ' CType parses the text as an Integer: "3" becomes 3 and non-numeric text throws
            ' InvalidCastException. With FixedDDB "3" and FixedSHDB "2" the dimension is
            ' FwDimension(0, 3, 0, 2).
            Dim dbd As Integer = CType(el.SelectSingleNode(XML_ELEM_OBJ_FIXED_DDB).FirstChild.Value, Integer)
            Dim she As Integer = CType(el.SelectSingleNode(XML_ELEM_OBJ_FIXED_SHDB).FirstChild.Value, Integer)
            Dim r As New JALBERIO.FX.Common.FwDimension(0, dbd, 0, she)

            Return (New RoomSensorObject(nO.Name, nO.Description, nO.ObjIcon, nO.SwID, nO.Category, r, nO.FwID))
        End Function

        ''' <summary>
        ''' Each rebuilt collection only receives items whose name matches a reference node, taken
        ''' in XML order. The first match by name wins, profile items with no node are left out of
        ''' the new profile, and two nodes with the same name add that item twice.
        ''' </summary>
        Public Overrides Sub CreateProfile(ByVal appObj As AppObject, ByVal oEl As System.Xml.XmlElement)
            Dim i0 As New Inputs()
            Dim o0 As New Outputs()
            Dim a0 As New Attributes()

            Dim n2ObjNum As String
            Dim pMode As eN2PollMode
            Dim wMode As eN2ProtocolCommand

            ' The loops below read appObj's Inputs, Outputs and Attributes, so the base profile is
            ' set up before they run.
            MyBase.CreateProfile(appObj, oEl)

            'Get RoomSensorTemparature-specific values from the XML
            Dim iEl As System.Xml.XmlElement = CType(oEl.SelectSingleNode("InReferences"), System.Xml.XmlElement)

            'Add the Inputs with their correct Reference configured
            For Each chNode As System.Xml.XmlNode In iEl.ChildNodes
                For Each Inp As Input In appObj.Inputs
                    If chNode.Name = Inp.Name Then
                        ' Only position-zero inputs get the N2 data; inputs at any other position
                        ' are kept as they are, so their existing information is not lost.
                        If Inp.FWInfo.Position = 0 Then
                            n2ObjNum = chNode.Attributes(XML_ATTR_N2_OBJ_NUM).Value
                            Dim attNum As String = chNode.Attributes(XML_ATTR_ATTRIBUTE_NUM).Value

                            'Writing Mode is now stored in the XML file instead of reading it from settings.ini
                            wMode = CType(CInt(chNode.Attributes(XML_ATTR_WRITING_MODE).Value), eN2ProtocolCommand)
                            pMode = CType(CInt(chNode.Attributes(XML_ATTR_POLLING_MODE).Value), eN2PollMode)
                            ' CompatibleList is handed over in its string form, as RoomSensorInput
                            ' expects.
                            i0.Add(New RoomSensorInput(Inp.Name, Inp.IsVisible, Inp.CompatibleList.ToString, Inp.Mandatory, _
                                                    Inp.FWInfo, Inp.TypeChangeable, n2ObjNum, attNum, wMode, pMode))
                        Else
                            i0.Add(Inp)
                        End If

                        'Jump to next Input
                        Exit For
                    End If
                Next
            Next

            iEl = CType(oEl.SelectSingleNode("OutReferences"), System.Xml.XmlElement)

            'Add the Outputs with their correct Reference configured
            For Each chNode As System.Xml.XmlNode In iEl.ChildNodes
                For Each Out As Output In appObj.Outputs
                    If chNode.Name = Out.Name Then
                        n2ObjNum = chNode.Attributes(XML_ATTR_N2_OBJ_NUM).Value
                        Dim attNum As String = chNode.Attributes(XML_ATTR_ATTRIBUTE_NUM).Value

                        pMode = CType(CInt(chNode.Attributes(XML_ATTR_POLLING_MODE).Value), eN2PollMode)
                        o0.Add(New RoomSensorOutput(Out.Name, Out.Type, Out.IsVisible, n2ObjNum, attNum, pMode))

                        'Jump to next Output
                        Exit For
                    End If
                Next
            Next

            ' Attribute nodes sit under the element named by the inherited XML_ELEM_OBJ_ATTS
            ' constant.
            iEl = CType(oEl.SelectSingleNode(XML_ELEM_OBJ_ATTS), System.Xml.XmlElement)

            'Add the attributes with their correct Reference configured
            For Each chNode As System.Xml.XmlNode In iEl.ChildNodes
                For Each Att As StandardAttribute In appObj.Attributes
                    If chNode.Name = Att.Name Then
                        ' As with inputs, only position-zero attributes are replaced and any
                        ' others are reused unchanged.
                        If Att.FWInfo.Position = 0 Then
                            'Configure FW variables
                            n2ObjNum = chNode.Attributes(XML_ATTR_N2_OBJ_NUM).Value
                            Dim attNum As String = chNode.Attributes(XML_ATTR_ATTRIBUTE_NUM).Value

                            'Writing Mode is now stored in the XML file instead of reading it from settings.ini
                            wMode = CType(CInt(chNode.Attributes(XML_ATTR_WRITING_MODE).Value), eN2ProtocolCommand)
                            pMode = CType(CInt(chNode.Attributes(XML_ATTR_POLLING_MODE).Value), eN2PollMode)

                            'Instanciate attribute
                            Dim arTmp As New RoomSensorAttribute(Att.Name, Att.Type, Att.IsVisible, Att.FWInfo, Att.Min, Att.Max, n2ObjNum, attNum, wMode, pMode)
                            ' The default passes through its Single form before becoming text
                            ' again, so a default written as 21.50 reaches SetDefault as the
                            ' current-culture text of 21.5.
                            arTmp.SetDefault(Att.DefaultValue.ToSingle.ToString)
                            a0.Add(arTmp)
                        Else
                            'If not the same object do not lose the information
                            a0.Add(Att)
                        End If

                        Exit For
                    End If
                Next
            Next

            ' The three rebuilt collections replace the profile as a single ObjectProfile.
            appObj.AttachProfile(New ObjectProfile(i0, o0, a0))
        End Sub

        ''' <summary>
        ''' Starts from the base update and then applies what only a room sensor stores. Each node
        ''' name under the inputs element must match an existing input; otherwise Item returns
        ''' nothing usable and the FWInfo access throws.
        ''' </summary>
        Public Overrides Function Update(ByVal templateObj As AppObject, ByVal el As System.Xml.XmlElement) As AppObject
            Dim newObj As AppObject = MyBase.Update(templateObj, el)
            Dim iEl As System.Xml.XmlElement = CType(el.SelectSingleNode(XML_ELEM_OBJ_INPUTS), System.Xml.XmlElement)

            If Not iEl Is Nothing Then
                For Each Inp As System.Xml.XmlNode In iEl.ChildNodes
                    Dim i0 As Input = CType(newObj.Inputs, Inputs).Item(Inp.Name)
                    ' The Reference text is hex and is decoded to bytes. The decoded length must
                    ' not exceed FWInfo.Raw, or CopyTo throws; shorter data overwrites only the
                    ' leading bytes.
                    Dim refVal As String = Inp.SelectSingleNode(XML_NODE_REFERENCE).FirstChild.Value

                    'Copy the imported RAW Reference into the device
                    ExportManager.HexToByte(refVal).CopyTo(i0.FWInfo.Raw, 0)
                    ' The raw copy applies to any input type, but only RoomSensorInput keeps
                    ' connection and region state.
                    If TypeOf i0 Is RoomSensorInput Then
                        Dim rStI As RoomSensorInput = CType(i0, RoomSensorInput)
                        rStI.IsConnected = True
                        ' The region is optional; without an N2Region node the input keeps
                        ' whatever region it had.
                        If Not Inp.SelectSingleNode(XML_NODE_N2_REGION) Is Nothing Then
                            rStI.Region = Inp.SelectSingleNode(XML_NODE_N2_REGION).FirstChild.Value
                        End If
                    End If
                Next
            End If

            ' Unlike inputs, each output listed here is cast straight to RoomSensorOutput, so a
            ' plain Output under that name throws InvalidCastException.
            Dim oEl As System.Xml.XmlElement = CType(el.SelectSingleNode(XML_ELEM_OBJ_OUTPUTS), System.Xml.XmlElement)

            If Not oEl Is Nothing Then
                For Each Outp As System.Xml.XmlNode In oEl.ChildNodes
                    Dim rStO As RoomSensorOutput = CType(CType(newObj.Outputs, Outputs).Item(Outp.Name), RoomSensorOutput)
                    rStO.IsConnected = True
                    If Not Outp.SelectSingleNode(XML_NODE_N2_REGION) Is Nothing Then
                        rStO.Region = Outp.SelectSingleNode(XML_NODE_N2_REGION).FirstChild.Value
                    End If
                Next
            End If

            Return newObj
        End Function
    End Class

    ''' <summary>
    ''' An output that carries N2 addressing. Its region is set only by the factory's Update,
    ''' through the Friend property, and falls back to the type's native region when unset.
    ''' </summary>
    <Serializable()> Public Class RoomSensorOutput
        Inherits Output
        Implements JALBERIO.Common.Items.IN2ObjectItem

        Private _n2ObjNumber As String
        Private _pollingMode As eN2PollMode
        Private _regionNumber As String
        Private _attributeNumber As String
        Private _IsConnected As Boolean

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal n2ObjNum As String, _
                            ByVal attributeNum As String, ByVal pollingMode As eN2PollMode)

            MyBase.New(name, type, visible)

            _n2ObjNumber = n2ObjNum
            _attributeNumber = attributeNum
            _pollingMode = pollingMode
        End Sub

        Friend Property Region() As String
            Get
                Return _regionNumber
            End Get
            Set(ByVal Value As String)
                _regionNumber = Value
            End Set
        End Property

        Public ReadOnly Property AttNumber() As String Implements JALBERIO.Common.Items.IN2ObjectItem.AttNumber
            Get
                Return _attributeNumber
            End Get
        End Property

        Public ReadOnly Property Mode() As JALBERIO.Common.Items.eN2PollMode Implements JALBERIO.Common.Items.IN2ObjectItem.Mode
            Get
                Return _pollingMode
            End Get
        End Property

        Public ReadOnly Property ObjNumber() As String Implements JALBERIO.Common.Items.IN2ObjectItem.ObjNumber
            Get
                ' The field is already a String. ToString throws if it is Nothing, which the
                ' factory avoids by always passing the node attribute's text.
                Return _n2ObjNumber.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Outputs carry no writing mode, so every instance reports InvalidProcolCommand.
        ''' </summary>
        Public ReadOnly Property ProtocolCommand() As JALBERIO.Common.Items.eN2ProtocolCommand Implements JALBERIO.Common.Items.IN2ObjectItem.ProtocolCommand
            Get
                Return eN2ProtocolCommand.InvalidProcolCommand
            End Get
        End Property

        ''' <summary>
        ''' With no region set, or an empty one, the text of the type's N2NativeRegion is returned;
        ''' a region of "5" returns "5".
        ''' </summary>
        Public ReadOnly Property RegNumber() As String Implements JALBERIO.Common.Items.IN2ObjectItem.RegNumber
            Get
                If String.IsNullOrEmpty(_regionNumber) Then
                    Return Type.TypeInfo.N2NativeRegion.ToString
                End If
                Return _regionNumber
            End Get
        End Property

        ''' <summary>
        ''' Update sets this to True for each output named in the imported XML; nothing in this code
        ''' sets it back to False.
        ''' </summary>
        Public Property IsConnected() As Boolean
            Get
                Return _IsConnected
            End Get
            Set(ByVal Value As Boolean)
                _IsConnected = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' An attribute with optional Min and Max limits. For struct types it mirrors each struct field
    ''' as a child StandardAttribute.
    ''' </summary>
    <Serializable()> Public Class StandardAttribute

        Inherits Attribute

        Public Overrides ReadOnly Property AttributeType() As JALBERIO.Common.Objects.eAttributeType
            Get
                Return JALBERIO.Common.Objects.eAttributeType.Standard
            End Get
        End Property

        Private mfMin As Single
        Private mfMax As Single
        Private mbOverrideMinMax As Boolean

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type)
            ' Passes visible True and no FWInfo, so limits are 0 and the override flag ends up
            ' False.
            Me.New(name, type, True, Nothing)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo)
            ' The full constructor sets the override flag to True, and it is reset here
            ' afterwards. Instances built this way read Min and Max as 0 through the fallthrough
            ' in those getters.
            Me.New(name, type, visible, fwInfo, 0, 0)
            mbOverrideMinMax = False
        End Sub

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo, _
                      ByVal min As Single, ByVal max As Single)
            MyBase.New(name, type, visible, fwInfo)

            mbOverrideMinMax = True
            mfMin = min
            mfMax = max

            ' Struct types get one child per field, indexed from 0 in field order, with this
            ' attribute as parent, limits of 0 and the same visibility and FWInfo. Because the
            ' child constructor repeats this step, nested structs are mirrored at every level.
            If TypeOf type Is JALBERIO.Common.Types.StructType Then
                Dim st As JALBERIO.Common.Types.StructType = CType(type, JALBERIO.Common.Types.StructType)
                ' Emptying the list first means Fields holds only the children built below.
                CType(Me, StructItem).Fields.Clear()

                Dim index As Integer

                For Each t As JALBERIO.Common.Types.Type In st.Fields
                    Dim defVal As JALBERIO.Common.Types.IValue = Nothing
                    If t.HasDefault Then
                        defVal = t.Default
                    End If
                    Dim fi As JALBERIO.Common.Items.Item = New StandardAttribute(t.FieldName, t, visible, fwInfo, 0, 0)
                    fi.Parent = Me
                    fi.Index = index
                    index += 1
                    CType(Me, StructItem).Fields.Add(CType(fi, IFieldItem))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reads DefaultValue, Min and Max from the child element named after each direct field,
        ''' for example Min 5 under a Setpoint element sets that field's minimum to 5. A field with
        ''' no matching element keeps its values, and nested fields are not visited. Every field
        ''' must be a StandardAttribute or the loop cast throws.
        ''' </summary>
        Public Overrides Sub LoadFields(ByVal xmlNode As System.Xml.XmlNode)
            If Not CType(Me, StructItem).Fields Is Nothing Then
                For Each f As StandardAttribute In CType(Me, StructItem).Fields
                    Dim sName As System.Xml.XmlNode = xmlNode.SelectSingleNode(f.Name)
                    If Not sName Is Nothing Then
                        Dim node As System.Xml.XmlNode = sName.SelectSingleNode("DefaultValue")

                        ' An empty DefaultValue element is skipped. Min and Max are not checked
                        ' this way, so an empty Min or Max element throws on FirstChild.Value.
                        If Not node Is Nothing AndAlso Not node.FirstChild Is Nothing Then
                            Dim sDefaultValue As String = node.FirstChild.Value
                            f.SetDefault(sDefaultValue)
                        End If

                        node = sName.SelectSingleNode("Min")
                        If Not node Is Nothing Then
                            Dim sMinValue As String = node.FirstChild.Value
                            ' Single.Parse follows the current culture, so the decimal separator
                            ' in the XML must match it.
                            f.mfMin = Single.Parse(sMinValue)
                        End If

                        node = sName.SelectSingleNode("Max")
                        If Not node Is Nothing Then
                            Dim sMaxAttr As String = node.FirstChild.Value
                            f.mfMax = Single.Parse(sMaxAttr)
                        End If
                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' When the override flag is False the getter ends without Return and yields 0, the default
        ''' for Single; Max behaves the same way.
        ''' </summary>
        ReadOnly Property Min() As Single
            Get
                If mbOverrideMinMax Then
                    Return mfMin
                End If
            End Get
        End Property

        ReadOnly Property Max() As Single
            Get
                If mbOverrideMinMax Then
                    Return mfMax
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A typed wrapper over CollectionBase. Adding through InnerList skips the collection's
    ''' OnInsert and OnValidate hooks.
    ''' </summary>
    Public Class objectTemplates
        Inherits CollectionBase
        Public Sub Add(ByVal oTemplate As UIObjectTemplate)
            InnerList.Add(oTemplate)
        End Sub
    End Class

    ''' <summary>
    ''' An attribute holding parallel arrays of default, minimum and maximum values, plus the
    ''' original type used when the raw value is built.
    ''' </summary>
    <Serializable()> Public Class UnitDependentAttribute
        Inherits Attribute

        Public Overrides ReadOnly Property AttributeType() As JALBERIO.Common.Objects.eAttributeType
            Get
                Return JALBERIO.Common.Objects.eAttributeType.UnitDependent
            End Get
        End Property

        Private msUnitDependent As String
        Private maDefValues() As Single
        Private maMinValues() As Single
        Private maMaxValues() As Single
        Private originType As JALBERIO.Common.Types.Type
        Private isKeepFloat As Boolean
        Private mbIsDifferential As Boolean

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal originalType As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo, _
                       ByVal defValues() As Single, ByVal minValues() As Single, ByVal maxValues() As Single, ByVal isKeepFloat As Boolean, ByVal bIsDifferential As Boolean)

            MyBase.New(name, type, visible, fwInfo)
            ' Each array is copied so that later changes to the caller's arrays do not reach this
            ' object. An empty input gives ReDim(-1), which is an empty array, while Nothing
            ' throws on Length.
            ReDim maDefValues(defValues.Length - 1)
            Array.Copy(defValues, maDefValues, defValues.Length)
            ReDim maMinValues(minValues.Length - 1)
            Array.Copy(minValues, maMinValues, minValues.Length)
            ReDim maMaxValues(maxValues.Length - 1)
            Array.Copy(maxValues, maMaxValues, maxValues.Length)
            originType = originalType
            Me.isKeepFloat = isKeepFloat
            mbIsDifferential = bIsDifferential
        End Sub

        ''' <summary>
        ''' The getter hands out the internal array itself, so callers writing into it change this
        ''' attribute's stored values.
        ''' </summary>
        Public ReadOnly Property DefaultValues() As Single()
            Get
                Return maDefValues
            End Get
        End Property

        Public ReadOnly Property MinValues() As Single()
            Get
                Return maMinValues
            End Get
        End Property

        Public ReadOnly Property MaxValues() As Single()
            Get
                Return maMaxValues
            End Get
        End Property

        Public ReadOnly Property IsDifferential() As Boolean
            Get
                Return mbIsDifferential
            End Get
        End Property

        ''' <summary>
        ''' With isKeepFloat the current Value is converted using the original type kept from
        ''' construction; otherwise the attribute's own type is used through Me.
        ''' </summary>
        Public Function GetRawValue() As Byte()
            Dim bRaw() As Byte = Nothing
            If isKeepFloat Then
                bRaw = JALBERIO.Common.Items.Converter.ValueToRaw(originType, Value, True)
            Else
                bRaw = JALBERIO.Common.Items.Converter.ValueToRaw(Me, True)
            End If
            Return bRaw
        End Function
    End Class
End Namespace
