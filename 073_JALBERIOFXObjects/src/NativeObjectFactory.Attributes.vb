Imports System.Globalization
Imports System.Xml
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
Partial Friend Class NativeObjectFactory

    ''' <summary>
    ''' Builds the attributes in two passes: the unit and type attributes first, so that a unit
    ''' dependent attribute can take the type of the current unit, then all the others. The unit
    ''' and type attributes are then put back at their place among the XML elements.
    ''' </summary>
    Private Sub pBuildAtts(ByVal oAtts As Attributes, ByVal oAttsEl As XmlElement)
        Dim elAtt As XmlNode, elData As XmlNode, eAttAtt As XmlAttribute
        Dim sSNVTId As String, sDefault As String, sDependent As String
        Dim bVisible As Boolean, bToolOnly As Boolean, bUnitDep As Boolean, bDifferential As Boolean, bKeepFloat As Boolean, bMinMax As Boolean
        Dim cdbIndex As Short, fMin As Single, fMax As Single
        Dim oType As JALBERIO.Common.Types.Type, oUnitType As JALBERIO.Common.Types.Type
        Dim oFWInfo As FWInfo, oAtt As Attribute
        Dim aDefValues() As Single, aMinValues() As Single, aMaxValues() As Single
        Dim oUnitAtt As BehaviorAttribute = Nothing
        Dim aBehaviorAtts As New List(Of TempAtt)
        ' Counts every element child, whether or not it is a units or types element. Each saved
        ' index is therefore the element's position among its element siblings. Text and comment
        ' nodes are not counted.
        Dim index As Integer = 0

        ' Units and types
        For Each elAtt In oAttsEl.ChildNodes
            If elAtt.NodeType = XmlNodeType.Element Then
                If elAtt.Name = XML_ELEM_ATT_UNITS Or elAtt.Name = XML_ELEM_ATT_TYPES Then
                    ' An attribute is tool only when the XML attribute is present, whatever its
                    ' value.
                    bToolOnly = Not elAtt.Attributes(XML_ATT_TOOL_ONLY) Is Nothing
                    ' Reset for each element so a SNVT id or CDB position from an earlier units or
                    ' types element does not carry over. Without a SNVT id element, Nothing is
                    ' passed on.
                    sSNVTId = Nothing
                    cdbIndex = 0
                    For Each elData In elAtt.ChildNodes
                        If elData.NodeType = XmlNodeType.Element Then
                            Select Case elData.Name
                                Case XML_ELEM_ITEM_CDB_POS
                                    cdbIndex = CShort(elData.FirstChild.Value)
                                Case XML_ELEM_ITEM_VISIBLE
                                    bVisible = CBool(elData.FirstChild.Value)
                                Case XML_ELEM_ITEM_SNVT_ID
                                    sSNVTId = elData.FirstChild.Value
                            End Select
                        End If
                    Next
                    ' The states are read from the child element named as the attribute.
                    oType = moTypeBuilder.BuildBehaviorAttribute(elAtt, sSNVTId)
                    ' Tool only attributes have no field in the CDB.
                    oFWInfo = Nothing
                    ' The field length is the behavior type's Length; CByte throws
                    ' OverflowException above 255.
                    If Not bToolOnly Then oFWInfo = New FWInfo(CType(0, eFWDBType), CByte(oType.Length), cdbIndex)
                    Dim oBehaviorAtt As New BehaviorAttribute(elAtt.Name, oType, bVisible, oFWInfo)
                    ' Defaults are applied in this first pass, so the unit attribute already has a
                    ' state when the second pass reads CurrentState for unit dependent attributes.
                    oBehaviorAtt.SetDefault()
                    ' Only one unit attribute is kept: if several report IsUnit, the last in
                    ' document order wins.
                    If oBehaviorAtt.IsUnit Then oUnitAtt = oBehaviorAtt
                    ' The index is stored with the attribute because it goes into oAtts only after
                    ' the second pass.
                    aBehaviorAtts.Add(New TempAtt(oBehaviorAtt, index))
                End If
                index += 1
            End If
        Next

        ' All the other attributes
        For Each elAtt In oAttsEl.ChildNodes
            ' Skips exactly the two element names handled in the first pass; each remaining
            ' element becomes one attribute.
            If elAtt.NodeType = XmlNodeType.Element AndAlso elAtt.Name <> XML_ELEM_ATT_UNITS AndAlso elAtt.Name <> XML_ELEM_ATT_TYPES Then
                ' Every value read for an element is reset so nothing carries over from the
                ' previous sibling. fMin and fMax are not reset, but they are only read when
                ' bMinMax is set again, and bMinMax is reset here.
                oType = Nothing
                sDependent = Nothing
                sDefault = Nothing
                cdbIndex = 0
                bToolOnly = False
                bUnitDep = False
                bDifferential = False
                bKeepFloat = False
                bMinMax = False
                aDefValues = New Single() {}
                aMinValues = New Single() {}
                aMaxValues = New Single() {}

                ' Kind flags come from the element's XML attributes; its values come from the
                ' child elements below.
                For Each eAttAtt In elAtt.Attributes
                    Select Case eAttAtt.Name
                        Case XML_ATT_DEVICE_DEPENDENT
                            sDependent = eAttAtt.Value
                        Case XML_ATT_UNIT_DEPENDENT
                            bUnitDep = CBool(eAttAtt.Value)
                        Case XML_ATT_UNIT_DIFFERENTIAL
                            bDifferential = CBool(eAttAtt.Value)
                        Case XML_ATT_KEEP_FLOAT
                            bKeepFloat = CBool(eAttAtt.Value)
                        Case XML_ATT_TOOL_ONLY
                            bToolOnly = True
                    End Select
                Next

                For Each elData In elAtt.ChildNodes
                    If elData.NodeType = XmlNodeType.Element Then
                        Select Case elData.Name
                            Case XML_ELEM_ITEM_CDB_POS
                                cdbIndex = CShort(elData.FirstChild.Value)
                            Case XML_ELEM_ITEM_VISIBLE
                                bVisible = CBool(elData.FirstChild.Value)
                            Case XML_ELEM_ITEM_SNVT_ID
                                oType = moTypeBuilder.Build(elData.FirstChild.Value)
                            ' Both default element names fill the same string, so if both appear
                            ' the later one wins.
                            Case XML_ELEM_ATT_DEFAULT_VALUE, XML_ELEM_ATT_DEFAULT_VALUE_1
                                sDefault = elData.FirstChild.Value
                            Case XML_ELEM_ATT_MIN
                                bMinMax = True
                                ' Invariant culture, so that 12.5, for example, parses the same on
                                ' a machine whose decimal separator is a comma.
                                fMin = Single.Parse(elData.FirstChild.Value, CultureInfo.InvariantCulture)
                            Case XML_ELEM_ATT_MAX
                                bMinMax = True
                                fMax = Single.Parse(elData.FirstChild.Value, CultureInfo.InvariantCulture)
                            Case XML_ELEM_ATT_DEF_VALUES
                                aDefValues = pReadUnitValues(elData)
                            Case XML_ELEM_ATT_MIN_VALUES
                                aMinValues = pReadUnitValues(elData)
                            Case XML_ELEM_ATT_MAX_VALUES
                                aMaxValues = pReadUnitValues(elData)
                        End Select
                    End If
                Next

                ' A unit dependent attribute takes the type of the current unit, or its
                ' differential type.
                oUnitType = oType
                ' Needs the unit attribute from the first pass, since oUnitAtt is dereferenced
                ' here.
                If bUnitDep Then
                    If bDifferential Then
                        oUnitType = moTypeBuilder.Build(oUnitAtt.CurrentState().DifferentialTypeID)
                    Else
                        oUnitType = moTypeBuilder.Build(oUnitAtt.CurrentState().TypeID)
                    End If
                End If

                ' Tool only attributes have no field in the CDB; a device dependent attribute takes
                ' one byte and a float kept as such four.
                oFWInfo = Nothing
                ' Length precedence: device dependent (1 byte) beats keep float (4 bytes), which
                ' beats the type's length. For example, a unit dependent attribute whose current
                ' unit type is 2 bytes long gets 2, or 4 if it also keeps float.
                If Not bToolOnly Then
                    If Not sDependent Is Nothing Then
                        oFWInfo = New FWInfo(CType(0, eFWDBType), 1, cdbIndex)
                    ElseIf bKeepFloat Then
                        oFWInfo = New FWInfo(CType(0, eFWDBType), 4, cdbIndex)
                    Else
                        oFWInfo = New FWInfo(CType(0, eFWDBType), CByte(oUnitType.Length), cdbIndex)
                    End If
                End If

                ' The attribute class follows the same precedence: device dependent, then unit
                ' dependent, then min/max, then standard.
                If Not sDependent Is Nothing Then
                    ' Without the device types the attribute keeps the name of the type it needs.
                    If moVarTypes Is Nothing Then
                        ' This constructor takes the type's name instead of a type, and no default
                        ' is set.
                        oAtt = New HWAttribute(elAtt.Name, bVisible, oFWInfo, sDependent)
                    Else
                        ' The device variable types are looked up by the dependent name.
                        oAtt = New HWAttribute(elAtt.Name, moVarTypes(sDependent), bVisible, oFWInfo)
                        oAtt.SetDefault()
                    End If
                ElseIf bUnitDep Then
                    ' Gets the unit type for its field, the SNVT type, and the per-unit default,
                    ' minimum and maximum arrays. Those arrays stay empty when their elements are
                    ' missing, and no SetDefault call follows.
                    oAtt = New UnitDependentAttribute(elAtt.Name, oUnitType, oType, bVisible, oFWInfo, aDefValues, aMinValues, aMaxValues, bKeepFloat, bDifferential)
                ElseIf bMinMax Then
                    oAtt = New StandardAttribute(elAtt.Name, oType, bVisible, oFWInfo, fMin, fMax)
                    ' sDefault is Nothing when the element has no default value element.
                    oAtt.SetDefault(sDefault)
                Else
                    oAtt = New StandardAttribute(elAtt.Name, oType, bVisible, oFWInfo)
                    oAtt.SetDefault(sDefault)
                End If
                ' For every attribute kind, fields are loaded from the element after the default
                ' is set.
                oAtt.LoadFields(elAtt)
                oAtt.Key = ""
                oAtts.Add(oAtt)
            End If
        Next

        ' Units and types go back to their place.
        For Each oTempAtt As TempAtt In aBehaviorAtts
            ' aBehaviorAtts is in document order, so its indexes ascend and each lower position is
            ' filled before the next insert. Example: elements Units, A, Types, B give indexes 0
            ' and 2. The second pass leaves A, B; Units at 0 gives Units, A, B; then Types at 2
            ' gives Units, A, Types, B.
            oAtts.Add(oTempAtt.moAtt, oTempAtt.miIndex)
        Next
    End Sub

    ''' <summary>
    ''' Values of a unit dependent attribute, one per unit in the order of the XML elements.
    ''' </summary>
    Private Function pReadUnitValues(ByVal oValuesEl As XmlNode) As Single()
        ' Only element children are read, each parsed with the invariant culture. Children 1.5 and
        ' 2 give {1.5, 2}, and no children give an empty array, the same as the callers' initial
        ' values.
        Dim aValues As New List(Of Single)
        For Each elValue As XmlNode In oValuesEl.ChildNodes
            If elValue.NodeType = XmlNodeType.Element Then
                aValues.Add(Single.Parse(elValue.FirstChild.Value, CultureInfo.InvariantCulture))
            End If
        Next
        Return aValues.ToArray()
    End Function

End Class
End Namespace
