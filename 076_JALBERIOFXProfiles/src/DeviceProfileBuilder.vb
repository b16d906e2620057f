' Turns an SDB profile element into a DeviceProfile. InnerBuild finds the I_AppObject child and
' hands its InReferences element, then its OutReferences element, to the subclass's
' BuildProfileItems; afterwards every typed item gets a starting value. Subclasses decide how each
' reference element becomes items, and they resolve types with the type builder inherited from
' ProfileBuilder. pGetStringValue reads an item's text value for subclasses, recursing through
' nested Fields elements. The shared helpers turn a DeviceNV into a DeviceCP and renumber a
' profile's CPs by position.
Imports System.Xml
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Base class for parsing profiles 
    '''     from SDB profile definition file (exported for LON tools).
    ''' </summary>
    Public MustInherit Class DeviceProfileBuilder
        Inherits ProfileBuilder

#Region " Protected attributes "

        ''' <summary>
        ''' Device application key given to the two-argument constructor; the one-argument
        ''' constructor leaves it Nothing. It is protected so subclasses can set it, as
        ''' McrDeviceProfileBuilder's constructor does.
        ''' </summary>
        Protected msDevAppKey As String

#End Region

#Region " Constants "

        ' Item names
        Protected Const DEVICE_ITEM_INPUT As String = "\RIN"
        Protected Const DEVICE_ITEM_OUTPUT As String = "\ROU"

        ' XML elements
        Protected Const XML_ELEM_VALUE As String = "Value"
        ''' <summary>
        ''' Child of the profile element that holds the input and output reference lists; InnerBuild
        ''' calls SelectSingleNode on it without a check, so it must be present.
        ''' </summary>
        Protected Const XML_ELEM_OBJ_INTERFACE As String = "I_AppObject"
        ''' <summary>
        ''' Names of the input and output containers; McrDeviceProfileBuilder also compares the
        ''' element's name against these to choose each item's direction.
        ''' </summary>
        Protected Const XML_ELEM_OBJ_INPS As String = "InReferences"
        Protected Const XML_ELEM_OBJ_OUTS As String = "OutReferences"
        ''' <summary>
        ''' Fallback container for structured values: pGetStringValue reads the last element of this
        ''' name when there is no Value text.
        ''' </summary>
        Protected Const XML_ELEM_FIELDS As String = "Fields"

#End Region

#Region " Constructors "

        ''' <summary>
        '''     Constructor
        ''' </summary>
        Sub New(ByVal typeBuilder As TypeBuilderEx)
            MyBase.New(typeBuilder)
        End Sub

        ''' <summary>
        '''     Constructor
        ''' </summary>
        Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal devAppKey As String)
            MyBase.New(typeBuilder)
            msDevAppKey = devAppKey
        End Sub

#End Region

#Region " Public functionality "

        ''' <summary>
        '''     Overloaded method.
        ''' </summary>
        ''' <param name="profEl"></param>
        Overloads Function Build(ByVal profEl As XmlElement) As DeviceProfile
            ' Casts InnerBuild's result, which is Nothing when the profile has neither
            ' InReferences nor OutReferences.
            Return CType(InnerBuild(profEl), DeviceProfile)
        End Function


#End Region

#Region " Protected functionality "

        ''' <summary>
        '''     Builds the items (inputs and outputs)
        '''     of the device profile.
        ''' </summary>
        ''' <param name="profile"></param>
        ''' <param name="el"></param>
        Protected MustOverride Sub BuildProfileItems(ByVal profile As DeviceProfile, _
                                                     ByVal el As XmlElement)

        ''' <summary>
        '''     Core of the class. Here will be implemented
        '''     the analyze of profile.
        ''' </summary>
        ''' <param name="profEl"></param>
        Protected Overrides Function InnerBuild(ByVal profEl As XmlElement) As Object
            ' The profile is created lazily, so it stays Nothing unless at least one reference
            ' list exists; pSetValues then skips it and Nothing is returned.
            Dim devProf As DeviceProfile = Nothing

            Dim objIntfNode As XmlNode
            Dim inpsEl As XmlElement
            Dim outsEl As XmlElement

            ' Get the "I_AppObject" element and
            ' process it within the context of SDB profiles
            objIntfNode = profEl.SelectSingleNode(XML_ELEM_OBJ_INTERFACE)

            ' Check whether there are Input NVs
            inpsEl = CType(objIntfNode.SelectSingleNode(XML_ELEM_OBJ_INPS), XmlElement)
            ' Inputs are handled before outputs, so input items are added to the profile first.
            If inpsEl IsNot Nothing Then
                If devProf Is Nothing Then
                    devProf = New DeviceProfile()
                End If

                BuildProfileItems(devProf, inpsEl)
            End If

            ' Check whether there are Output NVs
            outsEl = CType(objIntfNode.SelectSingleNode(XML_ELEM_OBJ_OUTS), XmlElement)
            If outsEl IsNot Nothing Then
                If devProf Is Nothing Then
                    devProf = New DeviceProfile()
                End If

                BuildProfileItems(devProf, outsEl)
            End If

            'set values (defaults for nv's and invalids for config proper.)
            pSetValues(devProf)

            Return devProf
        End Function

        ''' <param name="devNV"></param>
        Public Shared Function CloneDeviceItem(ByVal devNV As DeviceNV) As DeviceCP
            ' The new CP takes the NV's name, type, mandatory flag and position, with the key
            ' cleared and the offset zeroed; each target in the NV's target list is then added to
            ' the CP's list, so both objects hold the same target objects.
            Dim names As DeviceCP = New DeviceCP(devNV.Name, devNV.Type, devNV.IsMandatory)
            names.PositionIndex = devNV.PositionIndex
            names.Key = ""
            names.Offset = 0

            Dim ITargetObj As ITarget
            For Each ITargetObj In CType(devNV, ISource).Targets
                CType(names, ISource).Targets.Add(ITargetObj)
            Next

            Return names
        End Function

        ''' <param name="profile"></param>
        Public Shared Sub UpdateIndexes(ByVal profile As DeviceProfile)
            ' Gives the CPs consecutive Index values in PositionIndex order. MaxPosition is the NV
            ' count plus the CP count, and every position from 0 to MaxPosition-1 scans all CPs.
            ' Example: 5 NVs and 3 CPs with PositionIndex 5, 2, 7 give MaxPosition 8; positions 2,
            ' 5 and 7 match in turn, so the CPs get Index 1, 0, 2. A CP whose PositionIndex is
            ' negative or at least MaxPosition keeps its old Index. Two CPs at the same position
            ' get consecutive indexes in list order.
            Dim MaxPosition As Integer
            If profile IsNot Nothing Then
                If profile.NVs IsNot Nothing Then
                    MaxPosition = profile.NVs.Count
                End If
                If profile.CPs IsNot Nothing Then
                    MaxPosition += profile.CPs.Count
                End If
            End If
            Dim i As Integer = 0
            Dim CPIndex As Integer = 0
            If MaxPosition > 0 Then
                Dim CurrentCP As DeviceCP
                Do While i < MaxPosition
                    For Each CurrentCP In profile.CPs
                        If CurrentCP.PositionIndex = i Then
                            CurrentCP.Index = CType(CPIndex, Int16)
                            CPIndex += 1
                        End If
                    Next
                    i += 1
                Loop
            End If

            ' Sorting comes after renumbering, so the list is reordered only once every Index has
            ' been assigned.
            profile.SortCPs()
        End Sub

#End Region

#Region " Private functionality "

        ''' <summary>
        '''     Sets a value for every NV in profile passed as parameter.
        ''' </summary>
        ''' <param name="profile"></param>
        Private Sub pSetValues(ByVal profile As DeviceProfile)
            If profile IsNot Nothing Then
                Dim nv As DeviceNV
                Dim itemType As JALBERIO.Common.Types.Type
                For Each nv In profile.NVs
                    itemType = nv.Type
                    ' NVs without a type, such as the input NVs McrDeviceProfileBuilder creates,
                    ' keep their current value.
                    If itemType IsNot Nothing Then
                        ' Struct types and types that define an invalid value start as invalid;
                        ' every other typed NV starts at its default.
                        If TypeOf itemType Is StructType Or CType(itemType, AbstractType).HasInvalid Then
                            'if no valid foreign range is found, then reset the value to invalid 
                            nv.ResetToInvalid()
                        Else
                            nv.ResetToDefault()
                        End If
                    End If
                Next

                Dim cp As DeviceCP
                For Each cp In profile.CPs
                    itemType = cp.Type
                    If itemType IsNot Nothing Then
                        ' Every typed CP is reset to its default, whatever kind of type it has.
                        cp.ResetToDefault()
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        '''     Obtains the string value of the nv or cp passed as the itemNode
        ''' </summary>
        ''' <param name="itemNode"></param>
        Protected Function pGetStringValue(ByVal itemNode As XmlNode) As String
            ' Returns an item's value as text. A Value child with content wins. Otherwise the last
            ' Fields child is walked, and each of its children's values, found recursively, is
            ' appended with a trailing space. The result is Nothing when neither form is present
            ' or when any field yields Nothing.
            Dim valueBuilder As New Text.StringBuilder()
            Dim childNode As XmlNode
            Dim valueNode As XmlNode
            Dim foundValue As Boolean
            Dim tempValue As String

            tempValue = Nothing
            foundValue = False

            valueNode = itemNode.SelectSingleNode(XML_ELEM_VALUE)

            ' An empty Value element has no FirstChild, so it falls through to the Fields branch.
            If valueNode IsNot Nothing AndAlso valueNode.FirstChild IsNot Nothing Then
                valueBuilder.Append(valueNode.FirstChild.Value)
                foundValue = True
            Else
                Dim namedValueList As XmlNodeList
                namedValueList = itemNode.SelectNodes(XML_ELEM_FIELDS)

                If namedValueList IsNot Nothing AndAlso namedValueList.Count > 0 Then
                    Dim valueNodeList As XmlNodeList
                    Dim lastNamedValueIndex As Integer

                    foundValue = True
                    lastNamedValueIndex = namedValueList.Count - 1
                    ' When there are several Fields elements, only the last one is used.
                    valueNodeList = namedValueList.Item(lastNamedValueIndex).ChildNodes

                    For Each childNode In valueNodeList
                        ' Example: a Fields element with two children whose Value texts are 1 and
                        ' 2 gives "1 2 " with a trailing space; a Fields element with no children
                        ' gives an empty string.
                        tempValue = pGetStringValue(childNode)

                        If tempValue IsNot Nothing Then
                            valueBuilder.Append(tempValue)
                            valueBuilder.Append(" ")
                        Else
                            ' A single missing field value makes the whole result Nothing rather
                            ' than a partial string.
                            foundValue = False
                            Exit For
                        End If
                    Next
                End If
            End If

            If foundValue Then
                tempValue = valueBuilder.ToString()
            End If

            Return tempValue
        End Function

#End Region

    End Class
End Namespace
