' Builds an FXDeviceProfile from the object-interface element of a device description. The inputs
' and outputs sections are walked in turn, and each element child becomes a CP when it carries an
' IsDisplayable attribute, or an NV otherwise. Its type, mandatory flag and initial value are read
' from its children. After both sections, pSetValues resets every typed item, and the shared
' helpers convert an NV into a CP and renumber CPs by position.
Imports System.Xml
Imports JALBERIO.Common.Interfaces
Namespace JALBERIO.FX.Profiles
Public Class FXApdDeviceProfileBuilder
    Inherits Profiles.DeviceProfileBuilder
 
    Private Const XML_ELEM_SNVT As String = "SNVTConnectedItem"
    Private Const XML_ELEM_MANDATORY As String = "Mandatory"
    Private Const XML_ELEM_VALUE As String = "Value"
    Private Const XML_ELEM_DEF_VALUE As String = "DefaultValue"
    Private Const XML_ELEM_DEFAULT As String = "Default"

    Private Const XML_ATTR_IS_DISPLAYABLE As String = "IsDisplayable"

    Public Sub New(ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder)
        MyBase.New(typeBuilder)
    End Sub

    Public Function Build(ByVal profEl As XmlElement) As FXDeviceProfile
        Return Me.InnerBuild(profEl)
    End Function

    Protected Overrides Function InnerBuild(ByVal profEl As System.Xml.XmlElement) As Common.Interfaces.Profile
        Dim profile As FXDeviceProfile
        Dim inpsEl As XmlElement
        Dim outsEl As XmlElement
        Dim objInterfaceNode As XmlNode

        ' The object-interface node must exist, since both section lookups run on it. If neither
        ' section is present, profile stays Nothing and Nothing is returned.
        objInterfaceNode = profEl.SelectSingleNode(XML_ELEM_OBJ_INTERFACE)
        inpsEl = objInterfaceNode.SelectSingleNode(XML_ELEM_OBJ_INPS)
        If Not inpsEl Is Nothing Then
            If profile Is Nothing Then profile = New FXDeviceProfile
            Me.BuildProfileItems(profile, inpsEl)
        End If
        outsEl = objInterfaceNode.SelectSingleNode(XML_ELEM_OBJ_OUTS)
        If Not outsEl Is Nothing Then
            If profile Is Nothing Then profile = New FXDeviceProfile
            Me.BuildProfileItems(profile, outsEl)
        End If
        Me.pSetValues(profile)
        Return profile
    End Function

    Protected Overrides Sub BuildProfileItems(ByVal profile As Profiles.DeviceProfile, ByVal el As System.Xml.XmlElement)
        ' dir keeps its default when el is neither section. index restarts at 0 on each call, so
        ' inputs and outputs are numbered separately.
        Dim dir As eDirection
        Dim index As Short
        If el.Name = XML_ELEM_OBJ_INPS Then
            dir = eDirection.Input
        ElseIf el.Name = XML_ELEM_OBJ_OUTS Then
            dir = eDirection.Output
        End If
        For Each itemNode As Xml.XmlNode In el.ChildNodes
            ' Comments and whitespace are skipped and use no position, so positions count only
            ' element children, shared by the NVs and CPs of one section.
            If itemNode.NodeType = Xml.XmlNodeType.Element Then
                Dim item As FXDeviceItem = Me.pBuildItem(itemNode, dir)
                item.SetPositionIndex(index)
                index += 1
                If TypeOf (item) Is FXDeviceNV Then
                    DirectCast(profile, FXDeviceProfile).NVs.Add(item)
                ElseIf TypeOf (item) Is FXDeviceCP Then
                    DirectCast(profile, FXDeviceProfile).CPs.Add(item)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' NVs whose type has an invalid value are reset to it, and other typed NVs to their default;
    ''' typed CPs always go to default. Items without a resolved type are left untouched.
    ''' </summary>
    Private Sub pSetValues(ByVal profile As FXDeviceProfile)
        If profile Is Nothing Then Exit Sub
        For Each nv As FXDeviceNV In profile.NVs
            Dim type As JALBERIO.Common.Types.IType = nv.Type
            If Not type Is Nothing Then
                If type.HasInvalid Then
                    nv.ResetToInvalid()
                Else
                    nv.ResetToDefault()
                End If
            End If
        Next
        For Each cp As FXDeviceCP In profile.CPs
            Dim type As JALBERIO.Common.Types.IType = cp.Type
            If Not type Is Nothing Then
                cp.ResetToDefault()
            End If
        Next
    End Sub

    Private Function pBuildItem(ByVal itemNode As XmlNode, ByVal dir As eDirection) As FXDeviceItem
        Dim explicit As Boolean
        Dim mandatory As Boolean
        Dim name As String = itemNode.Name
        ' Only the attribute's presence matters: IsDisplayable="false" still makes the item a CP.
        If Not itemNode.Attributes(XML_ATTR_IS_DISPLAYABLE) Is Nothing Then
            explicit = True
        End If
        Dim sndVNTNode As XmlNode = itemNode.SelectSingleNode(XML_ELEM_SNVT)
        Dim snvtType As JALBERIO.Common.Types.Type
        ' Without an SNVTConnectedItem child, snvtType stays Nothing, so every TypeOf test below
        ' is False and no value is built.
        If Not sndVNTNode Is Nothing Then
            Dim sID As String = sndVNTNode.FirstChild.Value

            snvtType = Me.moSNVTTypeBuilder.Build(sID)
        End If
        Dim mandatoryNode As XmlNode = itemNode.SelectSingleNode(XML_ELEM_MANDATORY)
        If Not mandatoryNode Is Nothing Then
            mandatory = CType(mandatoryNode.FirstChild.Value, Boolean)
        Else
            mandatory = False
        End If
        Dim valueNode As XmlNode = itemNode.SelectSingleNode(XML_ELEM_VALUE)
        Dim value As Common.Types.IValue
        If Not valueNode Is Nothing AndAlso Not valueNode.FirstChild Is Nothing Then
            Dim sValue As String = valueNode.FirstChild.Value
            ' Structured types get no single value here; their fields are filled from nested
            ' elements by pLoadValues.
            If Not TypeOf (snvtType) Is JALBERIO.Common.Types.StructType Then
                Try
                    If TypeOf snvtType Is JALBERIO.Common.Types.EnumType Then
                        value = snvtType.CreateValue(CType(Integer.Parse(sValue), Integer))
                    ElseIf TypeOf snvtType Is JALBERIO.Common.Types.NumericType Then
                        value = snvtType.CreateValue(CType(Double.Parse(sValue), Double))
                    ElseIf TypeOf snvtType Is JALBERIO.Common.Types.TextType Then
                        value = snvtType.CreateValue(CType(sValue, String))
                    End If
                Catch
                    If snvtType.HasInvalid Then
                        value = snvtType.Invalid
                    End If
                End Try
            End If
        End If

        ' The parsed value reaches only CPs; NVs are built from name, type, mandatory flag and
        ' direction alone.
        If explicit Then
            Dim cp As FXDeviceItem = New FXDeviceCP(name, snvtType, mandatory, value)
            Dim networkCP As FXDeviceCP = DirectCast(cp, FXDeviceCP)
            networkCP.IsExplicit = True
            Me.pLoadValues(itemNode, cp)
            Return cp
        Else
            Return New Profiles.FXDeviceNV(name, snvtType, mandatory, dir)
        End If
    End Function

    ''' <summary>
    ''' Copies name, type, mandatory flag, position index and targets into a new CP. The same target
    ''' references are added to the CP's own Targets list, and the NV's value is not carried over.
    ''' </summary>
    Public Shared Function CloneDeviceItem(ByVal devNV As FXDeviceNV) As FXDeviceCP
        Dim cp As FXDeviceCP = New FXDeviceCP(devNV.Name, devNV.Type, devNV.Mandatory)
        cp.SetPositionIndex(devNV.PositionIndex)

        For Each target As IFXTarget In devNV.Targets
            cp.Targets.Add(target)
        Next
        Return cp
    End Function

    ''' <summary>
    ''' Gives CPs consecutive indexes in ascending PositionIndex order, scanning positions up to the
    ''' NV plus CP count. Example: with 9 items and CPs at positions 4, 1 and 7, position 1 gets
    ''' index 0, 4 gets 1 and 7 gets 2. A CP positioned at or above the count gets no new index, and
    ''' CPs sharing a position are numbered in list order.
    ''' </summary>
    Public Shared Sub UpdateIndexes(ByVal profile As FXDeviceProfile)
        Dim itemCount As Integer
        If Not profile Is Nothing Then
            If Not profile.NVs Is Nothing Then
                itemCount = profile.NVs.Count()
            End If
            If Not profile.CPs Is Nothing Then
                itemCount += profile.CPs.Count
            End If
        End If
        Dim positionIndex As Integer = 0
        Dim currIdx As Integer = 0
        If itemCount > 0 Then
            While positionIndex < itemCount
                For Each cp As FXDeviceCP In profile.CPs
                    If cp.PositionIndex = positionIndex Then
                        cp.setIndex(CShort(currIdx))
                        currIdx += 1
                    End If
                Next
                positionIndex += 1
            End While
        End If
        If Not profile Is Nothing Then profile.CPs.Sort()
    End Sub

    ''' <summary>
    ''' Only the last Fields child is used, and each of its children is matched to a field by name
    ''' and recursed into. With no Fields child, the loop runs over an empty list. A leaf reads its
    ''' Value only when its type is known.
    ''' </summary>
    Private Sub pLoadValues(ByVal itemNode As XmlNode, ByRef devItem As FXDeviceItem)
        If Not devItem.Fields Is Nothing AndAlso devItem.Fields.Count > 0 Then
            Dim productVersionNodes As XmlNodeList = itemNode.SelectNodes(XML_ELEM_FIELDS)
            Dim idx As Integer = productVersionNodes.Count - 1
            If idx >= 0 Then productVersionNodes = productVersionNodes(idx).ChildNodes
            For Each fieldNode As Xml.XmlNode In productVersionNodes
                Dim fieldCP As FXDeviceItem = DirectCast(devItem.GetItemByName(fieldNode.Name), FXDeviceItem)
                If Not fieldCP Is Nothing Then Me.pLoadValues(fieldNode, fieldCP)
            Next
        Else
            Dim valueTextNode As XmlNode = itemNode.SelectSingleNode(XML_ELEM_VALUE)
            If Not valueTextNode Is Nothing AndAlso Not valueTextNode.FirstChild Is Nothing AndAlso Not devItem.Type Is Nothing Then
                Dim value As String = valueTextNode.FirstChild.Value
                If TypeOf devItem.Type Is Common.Types.EnumType Then
                    devItem.Value = devItem.Type.CreateValue(CType(Integer.Parse(value), Integer))
                Else
                    devItem.Value = devItem.Type.CreateValue(value)
                End If
            End If
        End If
    End Sub
End Class
End Namespace
