' Turns a BACnet profile into a compiler-info model made of one service entry and one compiler
' object for each profile object. Each object holds property descriptors, and the kind of each
' descriptor depends on the property's reference type. BuildCompilingInfo walks the objects and
' their design properties. It uses a CompileDictionary to look up reference offsets and a
' TypeBuilderEx to get location factors, and it maps value types through _getPropertyValueType.
' CompilingDictionary is marked obsolete with the error flag set, so any code that uses it fails
' to compile; it parses XML point nodes into key-to-"Reference|Type" entries and splits them again
' on lookup.
Imports JALBERIO.Fx.Compilers.BACnet
Imports JALBERIO.FX.Profiles.BACnet.Interfaces
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.Compilers.BACnet.Interfaces
Imports JALBERIO.FX.Types
Imports JALBERIO.BACnet.Core
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Compilers
Public Class BACnetCompilerManager

        ''' <summary>
        ''' Version byte passed to the compiler info and to every compiler object built in
        ''' BuildCompilingInfo.
        ''' </summary>
        Private Const AREA_VERSION As Byte = 0
        Private Const CDB_VERSION As Byte = 0

        ''' <summary>
        ''' Builds the whole model in one pass, in profile order: first the service, then, for each
        ''' profile object, a compiler object filled with one descriptor per selected design
        ''' property. compilingInfo supplies offsets for linked items, and typeBuilder supplies
        ''' their location factor.
        ''' </summary>
        Public Function BuildCompilingInfo(ByVal bacnetProfile As IBACnetProfile, ByVal compilingInfo As CompileDictionary, ByVal typeBuilder As TypeBuilderEx) As IBACnetCompilerInfo

            Dim objectInstance As UInteger
            Dim objectType As UShort
            Dim compilerInfo As IBACnetCompilerInfo = Nothing

            'add service
            compilerInfo = New BACnetCompilerInfo(AREA_VERSION)
            ' The service carries two one-byte constants, value "16" at order 0 and value "0" at
            ' order 1, and the same values are written on every call.
            Dim cs As IBACnetCompilerService = New BACnetCompilerService
            cs.Properties.Add(New BACnetCompilerPropConst(0, 1, "16", eDataType.UInt8))
            cs.Properties.Add(New BACnetCompilerPropConst(1, 1, "0", eDataType.UInt8))
            compilerInfo.Services.Add(cs)

            'create objects
            Dim co As BACnetCompilerObject
            Dim cp As JALBERIO.FX.Compilers.BACnet.Interfaces.IBACnetCompilerProp = Nothing
            Dim compileQual As CompileQualifiers
            Dim idp As IFXBACnetDeviceProperty
            For Each bacnetObj As JALBERIO.FX.Profiles.BACnet.Interfaces.IFXBACnetObject In bacnetProfile.FXBACnetObjs
                ' Convert.ToUInt16 and Convert.ToUInt32 throw OverflowException if the profile's
                ' type or identifier does not fit these widths.
                co = New BACnetCompilerObject(AREA_VERSION, Convert.ToUInt16(bacnetObj.Type), Convert.ToUInt32(bacnetObj.Identifier), bacnetObj.Name)
                'create object properties
                Dim propValue As String
                For Each bacnetProp As FXBACnetProperty In bacnetObj.DesignProperties
                    compileQual = bacnetProp.CompileQualifiers
                    ' Only properties flagged ToBeCompiled are emitted, and the name, type and
                    ' identifier properties are always left out, because they are already passed
                    ' to the BACnetCompilerObject constructor.
                    If compileQual.ToBeCompiled AndAlso bacnetProp.BACnetPropertyIdentifier <> Convert.ToInt32(eBACnetPropertyIdentifier.ObjectName) AndAlso bacnetProp.BACnetPropertyIdentifier <> Convert.ToInt32(eBACnetPropertyIdentifier.ObjectType) AndAlso bacnetProp.BACnetPropertyIdentifier <> Convert.ToInt32(eBACnetPropertyIdentifier.ObjectIdentifier) Then
                        Select Case bacnetProp.CompileQualifiers.ReferenceType
                            Case BACnetPropertyReferenceType.Constant
                                ' For device properties, the current value is used only when
                                ' ApplicationOverride is set; otherwise the profile default is
                                ' compiled.
                                propValue = bacnetProp.Value.Value
                                If TypeOf bacnetProp Is IFXBACnetDeviceProperty Then
                                    idp = CType(bacnetProp, IFXBACnetDeviceProperty)
                                    If Not idp.ApplicationOverride Then propValue = bacnetProp.Value.Default
                                End If
                                ' CDBOrder gives the position of the descriptor, and Length and
                                ' ValueType give its encoded size and data type.
                                cp = New BACnetCompilerPropConst(Convert.ToUInt16(compileQual.CDBOrder), Convert.ToUInt16(compileQual.Length), propValue, _getPropertyValueType(compileQual.ValueType))
                            Case BACnetPropertyReferenceType.ObjectIdConstant
                                ' If no object is linked, the maximum values of both widths are
                                ' compiled in place of a real object type and instance.
                                objectInstance = UInt32.MaxValue
                                objectType = UInt16.MaxValue
                                Dim cItem As IFXBACnetObjectProperty = CType(bacnetProp, IFXBACnetObjectProperty)
                                If Not cItem.BACnetObject Is Nothing Then
                                    objectInstance = Convert.ToUInt32(cItem.BACnetObject.Identifier)
                                    objectType = Convert.ToUInt16(cItem.BACnetObject.Type)
                                End If
                                cp = New BACnetCompilerPropObjectID(Convert.ToUInt16(compileQual.CDBOrder), objectType, objectInstance)
                            Case BACnetPropertyReferenceType.ObjectPropertyIdConstant
                                objectInstance = UInt32.MaxValue
                                objectType = UInt16.MaxValue
                                Dim objProp As IFXBACnetObjectProperty = CType(bacnetProp, IFXBACnetObjectProperty)
                                If Not objProp.BACnetObject Is Nothing Then
                                    objectInstance = Convert.ToUInt32(objProp.BACnetObject.Identifier)
                                    objectType = Convert.ToUInt16(objProp.BACnetObject.Type)
                                End If
                                ' Same sentinel logic as the ObjectIdConstant case, but the
                                ' descriptor also names the PresentValue property of the
                                ' referenced object.
                                cp = New BACnetCompilerPropObjectIDListObjRef(Convert.ToUInt16(compileQual.CDBOrder), Convert.ToUInt16(objectType), Convert.ToUInt32(objectInstance), Convert.ToUInt16(eBACnetPropertyIdentifier.PresentValue))
                            Case BACnetPropertyReferenceType.EventFlagsConstant
                                'get OBJECT-PROPERTY-REFERENCE
                                Dim opRefProp As IFXBACnetObjectProperty = CType(bacnetProp.Parent.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference), IFXBACnetObjectProperty)
                                Dim opRefObj As IFXBACnetObject = opRefProp.BACnetObject
                                Dim itemProperty As IFXBACnetItemProperty = CType(opRefObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue), IFXBACnetItemProperty)
                                Dim e As IFXBACnetEvent = CType(itemProperty.Item, IFXBACnetEvent)

                                ' EventEnable and NotifyType come from the object being compiled,
                                ' while AckRequired comes from the referenced event. The
                                ' constructor receives them in the order enable, AckRequired,
                                ' NotifyType.
                                Dim ei As Byte = Convert.ToByte(bacnetObj.GetPropertyById(eBACnetPropertyIdentifier.EventEnable).Value.Value)
                                Dim ack As Byte = Convert.ToByte(bacnetObj.GetPropertyById(eBACnetPropertyIdentifier.NotifyType).Value.Value)
                                Dim et As Byte = Convert.ToByte(e.AckRequired)
                                cp = New BACnetCompilerPropEventFlags(Convert.ToUInt16(compileQual.CDBOrder), ei, et, ack)
                            Case BACnetPropertyReferenceType.HwFlagsConstant
                                Dim o As Boolean = False
                                Dim inhibit As FXBACnetProperty = bacnetObj.GetPropertyById(eBACnetPropertyIdentifier.OutOfService)
                                ' Subtracting from zero and converting to Boolean makes any
                                ' nonzero integer true: "1" gives -1, which is True, and "0" gives
                                ' 0, which is False. The value must parse as an integer, and the
                                ' flag is set only when the OutOfService property also has a
                                ' linked item.
                                If Not CType(inhibit, IFXBACnetItemProperty).Item Is Nothing AndAlso System.Convert.ToBoolean(0 - System.Convert.ToInt32(inhibit.Value.Value)) Then
                                    o = True
                                End If
                                cp = New BACnetCompilerPropHwObjFlags(Convert.ToUInt16(compileQual.CDBOrder), o)
                            Case BACnetPropertyReferenceType.SA
                                propValue = bacnetProp.Value.Value
                                If TypeOf bacnetProp Is IFXBACnetDeviceProperty Then
                                    idp = CType(bacnetProp, IFXBACnetDeviceProperty)
                                    If Not idp.ApplicationOverride Then propValue = bacnetProp.Value.Default
                                End If
                                ' Same override rule as the Constant case, but the descriptor
                                ' holds only the order and the value.
                                cp = New BACnetCompilerPropSA(Convert.ToUInt16(compileQual.CDBOrder), propValue)
                            Case BACnetPropertyReferenceType.SVA
                                ' The SVA case skips the override check and always compiles the
                                ' current value, with its length taken from the qualifiers.
                                cp = New BACnetCompilerPropSVA(Convert.ToUInt16(compileQual.CDBOrder), bacnetProp.Value.Value, Convert.ToUInt16(compileQual.Length))
                            Case BACnetPropertyReferenceType.MSA
                                Dim foProp As IFXBACnetStatesProperty = CType(bacnetProp, IFXBACnetStatesProperty)
                                Dim states As New List(Of KeyValuePair(Of Byte, String))
                                ' Each state becomes a byte/name pair. A state value above 255
                                ' makes Convert.ToByte throw OverflowException.
                                states.AddRange(foProp.States.Select(Function(st) New KeyValuePair(Of Byte, String)(System.Convert.ToByte(st.Value), st.Name)))
                                cp = New BACnetCompilerPropMSA(Convert.ToUInt16(compileQual.CDBOrder), states)
                            Case BACnetPropertyReferenceType.VA
                                If TypeOf bacnetProp Is IFXBACnetStatesProperty Then
                                    Dim notifPrioProp As IFXBACnetStatesProperty = CType(bacnetProp, IFXBACnetStatesProperty)
                                    ' A states-typed VA property needs at least two states. The
                                    ' value of States(0) goes first, a constant 0 goes in the
                                    ' middle and the value of States(1) goes last.
                                    cp = New BACnetCompilerPropNotificationPrio(Convert.ToUInt16(compileQual.CDBOrder), System.Convert.ToByte(notifPrioProp.States(0).Value), 0, System.Convert.ToByte(notifPrioProp.States(1).Value))
                                Else
                                    propValue = bacnetProp.Value.Value
                                    If TypeOf bacnetProp Is IFXBACnetDeviceProperty Then
                                        idp = CType(bacnetProp, IFXBACnetDeviceProperty)
                                        If Not idp.ApplicationOverride Then propValue = bacnetProp.Value.Default
                                    End If
                                    ' A plain VA property uses the same override rule as Constant
                                    ' and maps its value type, so an unsupported type throws here.
                                    cp = New BACnetCompilerPropVA(Convert.ToUInt16(compileQual.CDBOrder), propValue, _getPropertyValueType(compileQual.ValueType))
                                End If

                            Case BACnetPropertyReferenceType.FXReference
                                ' These defaults, location 0 and offset "0000", are compiled
                                ' whenever no link is resolved.
                                Dim referencedLocation As Byte = 0
                                Dim referencedOffset As String = "0000"
                                Dim commandable As Boolean = False

                                Dim propToLink As IFXBACnetNetworkItem = Nothing

                                Dim itemP As IFXBACnetItemProperty = CType(bacnetProp, IFXBACnetItemProperty)
                                If Not itemP.Item Is Nothing Then
                                    If TypeOf itemP.Item Is IFXBACnetNetworkItem Then
                                        propToLink = CType(itemP.Item, IFXBACnetNetworkItem)
                                    ElseIf TypeOf itemP.Item Is IFXBACnetEvent Then
                                        ' An event item is not linked directly; its RelatedItem is
                                        ' used as the link target instead.
                                        propToLink = CType(CType(itemP.Item, IFXBACnetEvent).RelatedItem, IFXBACnetNetworkItem)
                                    End If

                                    ' The offset and location are resolved only for an explicit
                                    ' link or a nonzero property value (same zero-test as above);
                                    ' otherwise the defaults stay in place.
                                    If itemP.IsExplicitLink OrElse System.Convert.ToBoolean(0 - System.Convert.ToInt32(bacnetProp.Value.Value)) Then
                                        Dim ref As String = compilingInfo.GetReference(DirectCast(propToLink, IFXBACnetItem).Key)
                                        ' An empty lookup result, meaning the key is not in the
                                        ' dictionary, keeps the default offset "0000".
                                        If ref <> "" Then referencedOffset = ref
                                        Dim l As AbstractType = CType(propToLink.BaseType, AbstractType)
                                        ' The location byte is the Factor that typeBuilder reports
                                        ' for the linked item's base type ID.
                                        referencedLocation = typeBuilder.Build(l.ID).TypeInfo.Factor
                                    End If

                                    If TypeOf itemP Is IFXSwBACnetItemProperty Then
                                        commandable = CType(itemP, IFXSwBACnetItemProperty).Commandable
                                        ' Software I/O item properties also carry their
                                        ' Commandable flag into the descriptor.
                                        cp = New BACnetCompilerPropRefPVswIO(Convert.ToUInt16(compileQual.CDBOrder), referencedOffset, referencedLocation, commandable)
                                    Else
                                        If bacnetProp.BACnetPropertyIdentifier = eBACnetPropertyIdentifier.POLARITY Then
                                            ' A nonzero POLARITY value wraps the resolved
                                            ' reference; a zero value compiles the constant "0"
                                            ' and ignores the reference.
                                            If System.Convert.ToBoolean(0 - System.Convert.ToInt32(bacnetProp.Value.Value)) Then
                                                cp = New BACnetCompilerPropPolarity(New BACnetCompilerPropRef(Convert.ToUInt16(compileQual.CDBOrder), referencedOffset, referencedLocation))
                                            Else
                                                cp = New BACnetCompilerPropPolarity(Convert.ToUInt16(compileQual.CDBOrder), "0")
                                            End If
                                        Else
                                            cp = New BACnetCompilerPropRef(Convert.ToUInt16(compileQual.CDBOrder), referencedOffset, referencedLocation)
                                        End If
                                    End If
                                Else
                                    ' Without a linked item, POLARITY always compiles as "0", and
                                    ' any other property compiles as a reference at offset "0000"
                                    ' with location 0.
                                    If bacnetProp.BACnetPropertyIdentifier = eBACnetPropertyIdentifier.POLARITY Then
                                        cp = New BACnetCompilerPropPolarity(Convert.ToUInt16(compileQual.CDBOrder), "0")
                                    Else
                                        cp = New BACnetCompilerPropRef(Convert.ToUInt16(compileQual.CDBOrder), referencedOffset, referencedLocation)
                                    End If
                                End If
                        End Select

                        ' The descriptor is added to the current object in design-property order;
                        ' the objects are added to compilerInfo afterwards in profile order.
                        co.Properties.Add(cp)
                    End If
                Next
                compilerInfo.BACnetObjects.Add(co)
            Next
            Return compilerInfo
        End Function

        ''' <summary>
        ''' Maps the profile value type to a compiler data type. Enum is encoded as UInt8, and any
        ''' other type throws.
        ''' </summary>
        Private Function _getPropertyValueType(ByVal valueType As BACnetTypes) As eDataType
            Select Case valueType
                Case BACnetTypes.UInt8 : Return eDataType.UInt8
                Case BACnetTypes.UInt8 : Return eDataType.UInt8
                Case BACnetTypes.UInt16 : Return eDataType.UInt16
                Case BACnetTypes.UInt32 : Return eDataType.UInt32
                Case BACnetTypes.Float : Return eDataType.Float
                Case BACnetTypes.Enum : Return eDataType.UInt8
                Case Else
                    Throw New Exception("Property type not managed")
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Keeps a flat lookup from point keys to their reference and type.
    ''' </summary>
    <Obsolete("This class is obsolete: use the JALBERIO.Common.Items.CompilingDictionary", True)> _
    Public Class CompilingDictionary

        ''' <summary>
        ''' Each value is stored as "Reference|Type", and the two parts are split apart again by
        ''' _getValues.
        ''' </summary>
        Private innerDictionary As Dictionary(Of String, String)

        ''' <summary>
        ''' A Nothing node gives an empty dictionary, so every lookup then returns "".
        ''' </summary>
        Public Sub New(ByVal appPointsXml As System.Xml.XmlNode)
            innerDictionary = New Dictionary(Of String, String)

            If Not appPointsXml Is Nothing Then

                Dim xml As System.Xml.XmlNode

                For Each xml In appPointsXml.ChildNodes
                    _addToDictionary(xml)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Application points are loaded before device points. A key that occurs in both makes
        ''' Dictionary.Add throw ArgumentException.
        ''' </summary>
        Public Sub New(ByVal appPointsXml As System.Xml.XmlNode, ByVal DevicePointXml As System.Xml.XmlNode)

            innerDictionary = New Dictionary(Of String, String)

            If Not appPointsXml Is Nothing Then

                Dim xml As System.Xml.XmlNode

                For Each xml In appPointsXml.ChildNodes
                    _addToDictionary(xml)
                Next
            End If

            If Not DevicePointXml Is Nothing Then

                Dim xml As System.Xml.XmlNode

                For Each xml In DevicePointXml.ChildNodes
                    _addToDictionary(xml)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns the second part of the stored entry, or "" when the key is unknown.
        ''' </summary>
        Public Function GetItemType(ByVal Key As String) As String
            Dim values As String() = _getValues(Key)
            If Not values Is Nothing Then
                Return values(1)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Returns the first part of the stored entry, or "" when the key is unknown;
        ''' BuildCompilingInfo relies on this empty result to keep its default offset.
        ''' </summary>
        Public Function GetReference(ByVal Key As String) As String
            Dim values As String() = _getValues(Key)
            If Not values Is Nothing Then
                Return values(0)
            End If
            Return ""
        End Function

        Private Function _getValues(ByVal Key As String) As String()
            If Not innerDictionary.ContainsKey(Key) Then
                Return Nothing
            End If
            ' Splitting on '|' returns the parts intact only if Reference contains no '|'. For
            ' example, Reference "A|B" with Type "T" is stored as "A|B|T", and GetItemType then
            ' returns "B".
            Return innerDictionary(Key).Split("|"c)
        End Function

        Private Sub _addToDictionary(ByVal node As System.Xml.XmlNode)

            ' Each child node must carry Key, Reference and Type attributes, because .Value is
            ' read directly from each one.
            Dim Key As String = node.Attributes.Item("Key").Value
            Dim Reference As String = node.Attributes.Item("Reference").Value
            Dim Type As String = node.Attributes.Item("Type").Value

            'add an access key to dictionary
            innerDictionary.Add(Key, Reference + "|" + Type)
        End Sub

    End Class
End Namespace
