Imports JALBERIO.Common
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types
Imports System.Xml

Namespace JALBERIO.FX.Applications
    ''' <summary>
    ''' ApdDeviceApplicationBuilder builds DeviceApplication from xml node.
    ''' </summary>
    Public Class ApdDeviceApplicationBuilder
        Inherits DeviceApplicationBuilder

#Region "Declarations"

#Region "XML"
        ''' <summary>
        ''' xml leaf for application object Macro.
        ''' </summary>
        Private Const XML_ELEM_O_MACRO As String = "O_Macro"

        ''' <summary>
        ''' xml leaf for application objects.
        ''' </summary>
        Private Const XML_ELEM_OBJ_APPOBJS As String = "AppObjects"
        ''' <summary>
        ''' xml element for events.
        ''' </summary>
        Private Const XML_ELEM_EVENTS As String = "EventsCollection"
#End Region

        ''' <summary>Eventhandler to return the progress</summary>
        ''' <param name="state">Eventstate</param>
        ''' <param name="percent">Progress Status</param>
        Public Event ApplicationLoading(ByVal state As eLoadingState, ByVal percent As Integer)

#End Region

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="typeBuilder">Type Builder.</param>
        Public Sub New(ByVal typeBuilder As TypeBuilderEx)
            ' Uses ApdDeviceBuilder when no device builder is supplied.
            MyBase.New(typeBuilder, New ApdDeviceBuilder())
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="typeBuilder">Type Builder.</param>
        ''' <param name="deviceBuilder">Device Builder.</param>
        Public Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal deviceBuilder As DeviceBuilder)
            MyBase.New(typeBuilder, deviceBuilder)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="typeBuilder">Type Builder.</param>
        ''' <param name="objectBuilder">Object Builder</param>
        ''' <param name="deviceBuilder">Device Builder.</param>
        Public Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal objectBuilder As ObjectBuilder, ByVal deviceBuilder As DeviceBuilder)
            MyBase.New(typeBuilder, objectBuilder, deviceBuilder)
        End Sub

        ''' <summary>
        ''' Update the CPs into Link NVI of device profile.
        ''' </summary>
        ''' <param name="devApp">device application</param>
        Public Overrides Sub UpdateDeviceProfile(ByVal devApp As DeviceApplication)
            ' Replaces each input NV fed by a NetworkCP with a CP clone, then drops those NVs from
            ' the profile.
            Dim newCP As DeviceCP       ' New generated CP
            Dim source As JALBERIO.Common.Items.ISource
            Dim target As JALBERIO.Common.Items.ITarget
            Dim indexes As New ArrayList
            Dim index As Integer
            Dim i As Integer
            Dim profile As DeviceProfile
            Dim oNV As DeviceNV

            profile = devApp.Profile
            If profile Is Nothing Then Exit Sub

            ' Find Nvs with linkNvi
            If profile.NVs IsNot Nothing Then
                ' Nothing is removed from profile.NVs inside this loop; removals wait until after
                ' it so the enumeration is not disturbed.
                For Each oNV In profile.NVs
                    If oNV.Direction = eDirection.INPUT Then
                        target = oNV
                        source = target.Source
                        If TypeOf source Is NetworkCP Then
                            newCP = CType(ApdDeviceProfileBuilder.CloneDeviceItem(oNV), DeviceCP)
                            newCP.Source = source
                            ' The index is taken before RemoveAt so the clone takes the NV's exact
                            ' place in the source's target order.
                            index = CType(source, NetworkCP).Targets.IndexOf(target)
                            CType(source, NetworkCP).Targets.RemoveAt(index)
                            CType(source, NetworkCP).Targets.Insert(index, newCP)
                            profile.AddItem(newCP)
                            ' Indexes are recorded in the order of profile.NVs, so they ascend.
                            indexes.Add(CType(oNV, Item).Index)
                        End If
                    End If
                Next
            End If

            ApdDeviceProfileBuilder.UpdateIndexes(profile)

            'workaround for workbench not being able to remove from the middle of a collection
            ' what it does do is shift the items and whack the last one in the list.
            Dim k As Integer = 0
            ' The k-th removal subtracts k because each earlier removal shifted later items down
            ' by one. For example, recorded 2 and 5 remove positions 2 and then 4. This assumes
            ' each Index equals the NV's position in nvList.
            For Each i In indexes
                profile.RemoveNV(CType(i, Integer) - k)
                k += 1
            Next

        End Sub

#Region "Overrides"
        ''' <summary>
        ''' Builds the DeviceApplication based on information provided in device node.
        ''' </summary>
        ''' <param name="el">DeviceApplication XmlElement, should be device element</param>
        ''' <returns>DeviceApplication</returns>
        Protected Overrides Function BuildDeviceApplication(ByVal el As XmlElement) As DeviceApplication
            Dim oObjs As AppObjects
            Dim oDevApp As DeviceApplication
            Dim oDevice As Device
            Dim oProfile As DeviceProfile
            Dim enType As VariableTypes

            ' Percentages run 0, 10, 60, 85, 95, 100. Each Stop and the following Start share a
            ' value, so progress never moves backward.
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceInfo, 0)

            oDevice = InnerBuildDevice(moDevBuilder, el)
            ' The enum types built here must exist before LoadTypes, which the object builder
            ' needs before BuildObjects.
            If oDevice IsNot Nothing Then enType = moDevBuilder.BuildHwEnumTypes(moTypeBuilder, oDevice.Name)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceInfo, 10)

            If oDevice Is Nothing = False Then

                'Creating a device application
                oDevApp = InnerCreateDeviceApplication(el, oDevice)
                ' The key grows on every successful build, so applications from one builder get
                ' distinct keys. For example, miKey 0 becomes D1.
                miKey += 1
                'We build device key based on incremental key.
                oDevApp.SetKey("D" & CStr(miKey))

                RaiseEvent ApplicationLoading(eLoadingState.StartLoadingObjects, 10)

                moObjBuilder.LoadTypes(enType)
                ' This returns Nothing when AppObjects/O_Macro is absent. The Nothing is then
                ' passed on to LoadObjects, the connections and the ports.
                oObjs = InnerBuildObjects(oDevApp, moObjBuilder, el)
                oDevApp.LoadObjects(oObjs)

                RaiseEvent ApplicationLoading(eLoadingState.StopLoadingObjects, 60)

                RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceProfile, 60)

                'We build device profile
                oProfile = InnerBuildProfile("D" & CStr(miKey), el)
                ' The profile is built with the same "D" & miKey key as the application, so miKey
                ' must not change between the two calls.
                oDevApp.LoadProfile(oProfile)

                RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceProfile, 85)

                ' Connections need both the profile and the objects, so this step must follow both
                ' builds.
                RaiseEvent ApplicationLoading(eLoadingState.StartLoadingConnections, 85)
                'Adding connection information for device profile
                InnerBuildConnections(oProfile, oObjs, el)

                ' Compatible lists are calculated after connections exist and before ports are
                ' built.
                RaiseEvent ApplicationLoading(eLoadingState.StopLoadingConnections, 95)

                ' set properly the type list for NVO/NCI of profile
                pSetCompatibleList(oProfile)

                RaiseEvent ApplicationLoading(eLoadingState.StartLoadingPorts, 95)

                'Build Port information
                InnerBuildPorts(oDevice, oObjs, oDevApp)

                RaiseEvent ApplicationLoading(eLoadingState.StopLoadingPorts, 100)

                RaiseEvent ApplicationLoading(eLoadingState.StopLoading, 100)

                Return oDevApp
            End If
            ' When there is no device, no StopLoading event is raised after StopLoadingDeviceInfo
            ' at 10.
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the AppObjects information in XmlElement provided by FX.
        ''' </summary>
        ''' <param name="oDevApp">Device Application needed to add folderitems and owner.</param>
        ''' <param name="objBuilder">ObjectBuilder used to build app objects.</param>
        ''' <param name="el">XmlElement for app objects.</param>
        ''' <returns>AppObjects</returns>
        Protected Overrides Function InnerBuildObjects(ByVal oDevApp As DeviceApplication, _
                                              ByVal objBuilder As ObjectBuilder, _
                                              ByVal el As XmlElement) As AppObjects
            Dim objsEl As XmlElement
            Dim oAppObjs As AppObjects = Nothing
            ' The XPath is "AppObjects/O_Macro" relative to el; the empty strings do not change
            ' it. Only the first matching O_Macro is used.
            objsEl = el.SelectSingleNode(("" & XML_ELEM_OBJ_APPOBJS + "" & "/" & XML_ELEM_O_MACRO & ""))
            If objsEl Is Nothing = False Then
                oAppObjs = objBuilder.BuildObjects(oDevApp.Key, objsEl, 1)
            End If
            Return oAppObjs
        End Function

        ''' <summary>
        ''' Adds connection information to the device profile.
        ''' </summary>
        ''' <param name="devProfile">device profile.</param>
        ''' <param name="objs">application objects</param>
        ''' <param name="el">xml element</param>
        Protected Overrides Sub InnerBuildConnections(ByVal devProfile As DeviceProfile, ByVal objs As AppObjects, ByVal el As XmlElement)
            Dim connBuilder As ConnectionManager
            Dim appObjsNode As XmlElement

            ' This uses the same path as InnerBuildObjects. The node is passed on even when
            ' Nothing.
            appObjsNode = el.SelectSingleNode(("" & XML_ELEM_OBJ_APPOBJS + "" & "/" & XML_ELEM_O_MACRO & ""))
            connBuilder = New ConnectionManager(moTypeBuilder)
            ' devProfile must actually be a DeviceProfile, or this cast throws
            ' InvalidCastException.
            connBuilder.Build(CType(devProfile, DeviceProfile), objs, appObjsNode)
        End Sub

        ''' <summary>
        ''' Builds device profile based on the given device application key and xml element.
        ''' </summary>
        ''' <param name="devAppKey">DeviceApplication key, i.e. D1.</param>
        ''' <param name="el">XmlElement</param>
        ''' <returns>DeviceProfile</returns>
        Protected Overrides Function InnerBuildProfile(ByVal devAppKey As String, ByVal el As XmlElement) As DeviceProfile
            Dim profBuilder As ApdDeviceProfileBuilder
            Dim appObjNode As XmlElement
            Dim oProfile As DeviceProfile

            appObjNode = el.SelectSingleNode(("" & XML_ELEM_OBJ_APPOBJS + "" & "/" & XML_ELEM_O_MACRO & ""))
            ' A new profile builder is created per call and bound to the given application key.
            profBuilder = New ApdDeviceProfileBuilder(moTypeBuilder, devAppKey)
            oProfile = profBuilder.Build(appObjNode)
            Return oProfile
        End Function
#End Region

        ''' <summary>
        ''' calculate the compatible list for all CPs, NCIs and NVOs
        ''' </summary>
        ''' <param name="profile">Device profile</param>
        Private Sub pSetCompatibleList(ByVal profile As DeviceProfile)
            ' Input NVs calculate their own list. Output NVs take a list built from their type ID.
            ' NVs with any other direction are left unchanged.
            If Not profile Is Nothing Then
                ' set the sender type list to each NCI in profile
                ' set the receiver type list to each NVO/NCI in profile
                Dim nv As DeviceNV
                For Each nv In profile.NVs
                    If nv.Direction = eDirection.INPUT Then
                        nv.CalculateCompList()
                    ElseIf nv.Direction = eDirection.OUTPUT Then
                        If Not (nv.Type Is Nothing) Then
                            ' An output NV without a Type keeps its existing list.
                            nv.SetNvoCompList(New JALBERIO.FX.Common.TypeInfoList(moTypeBuilder.BuildNVOCompatibleList(nv.Type.ID).ToString()))
                        End If
                    End If
                Next nv

                ' set the sender type list to each CP in profile
                Dim cp As DeviceCP
                For Each cp In profile.CPs
                    cp.CalculateCompList()
                Next cp
            End If
        End Sub

    End Class

End Namespace
