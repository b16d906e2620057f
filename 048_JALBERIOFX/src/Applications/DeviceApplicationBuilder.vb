' Turns an application XML description into a DeviceApplication through a fixed sequence of
' stages. First the hardware device is resolved from its Device and FWVersion elements, and its
' hardware enum types are handed to the object builder. Then the application objects, device
' profile, connections, compatibility lists and software ports are built in turn. Family-specific
' subclasses supply the profile, objects and connections through the Inner hooks, while this class
' owns the stage order and the shared type, object and device builders. A counter gives each fully
' built application a key, and each stage reports progress through ApplicationLoading, including
' percentages relayed from the object builder.
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Events
Imports System.Xml
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Applications
''' <summary>
''' Must be subclassed because the profile hook has no default body; the object and connection hooks
''' return Nothing or do nothing unless a subclass overrides them.
''' </summary>
Public MustInherit Class DeviceApplicationBuilder

#Region "Specific devices declaration"

    ''' <summary>
    ''' Names of the root's child elements read by InnerBuildDevice and
    ''' InnerCreateDeviceApplication.
    ''' </summary>
    Private Const XML_ELEM_DEVICE_NAME As String = "Device"
    Private Const XML_ELEM_DEVICE_FW_VERSION As String = "FWVersion"
    Private Const XML_ELEM_EXPORT As String = "Export"

#End Region

#Region "Fields & Properties"

    'key for identify object dentro il sistema
    Protected Const DEV_APP_KEY As Char = "D"c
    Protected Const START_OBJ_KEY_INDEX As Integer = 1

    ''' <summary>
    ''' Shared with the device builder for enum, signal and compatibility lookups; InnerBuildDevice
    ''' also points it at the NVO table of the device being loaded.
    ''' </summary>
    Protected moTypeBuilder As TypeBuilderEx
    ''' <summary>
    ''' Declared WithEvents so its ObjectLoading progress is forwarded as ApplicationLoading; the
    ''' object stages call it directly, so it must be assigned before a full build or a
    ''' DeviceProfileObject section build.
    ''' </summary>
    Protected WithEvents moObjBuilder As ObjectBuilder
    ''' <summary>
    ''' The section builders put a default family builder here when it is Nothing, and that
    ''' assignment stays for later calls.
    ''' </summary>
    Protected moDevBuilder As DeviceBuilder
    ''' <summary>
    ''' Counter behind application keys; it grows by one for each application given a key, so one
    ''' builder instance hands out D1, D2, D3 and so on.
    ''' </summary>
    Protected miKey As Integer
    Private moConnectBuilder As ConnectionManager
    ''' <summary>
    ''' Last percentage reported by the object builder.
    ''' </summary>
    Protected miLoadingPercent As Integer

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised at the start and end of each stage with the cumulative percentage reached so far, and
    ''' during object loading with the object builder's own value.
    ''' </summary>
    Public Event ApplicationLoading(ByVal state As eLoadingState, ByVal percent As Integer)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves the object builder unset; a subclass has to assign moObjBuilder before any path that
    ''' loads objects.
    ''' </summary>
    Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal deviceBuilder As DeviceBuilder)

        moTypeBuilder = typeBuilder
        moDevBuilder = deviceBuilder
    End Sub

    Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal objectBuilder As ObjectBuilder, ByVal deviceBuilder As DeviceBuilder)

        moTypeBuilder = typeBuilder
        moObjBuilder = objectBuilder
        moDevBuilder = deviceBuilder
    End Sub

#End Region

#Region "Device Application"

    ''' <summary>
    ''' Create a DeviceApplication by a XML file.
    ''' </summary>
    ''' <param name="filename">The application XML file.</param>
    Public Function Build(ByVal filename As String) As DeviceApplication

        Dim oXmlDoc As New XmlDocument
        ' Clearing the resolver stops the load from fetching external DTDs or entities referenced
        ' by the file.
        oXmlDoc.XmlResolver = Nothing

        ' Load throws on a missing file or malformed XML; nothing here catches it.
        oXmlDoc.Load(filename)

        Dim oElement As XmlElement = oXmlDoc.DocumentElement
        Return BuildDeviceApplication(oElement)

    End Function

    ''' <summary>
    ''' Create a DeviceApplication by a XML element.
    ''' </summary>
    ''' <param name="el">The application XML element.</param>
    Public Function Build(ByVal el As XmlElement) As DeviceApplication

        Return BuildDeviceApplication(el)
    End Function

    ''' <summary>
    ''' Any section value not matched below returns Nothing; the Device section raises no events,
    ''' and neither the Device nor the DeviceProfile section assigns a key.
    ''' </summary>
    Public Function BuildSection(ByVal el As XmlElement, ByVal section As eDeviceApplicationSection) As DeviceApplication

        Dim oDevApp As DeviceApplication = Nothing

        Select Case section

            Case eDeviceApplicationSection.Device
                oDevApp = _buildBasic(el)

            Case eDeviceApplicationSection.DeviceProfile
                oDevApp = _buildDeviceProfile(el)
            Case eDeviceApplicationSection.DeviceProfileObject
                oDevApp = _buildDeviceProfileObject(el)

        End Select

        Return oDevApp

    End Function

    ''' <summary>
    ''' Updates DeviceProfile after file changes
    ''' </summary>
    ''' <param name="devApp">Device application.</param>
    Public Overridable Sub UpdateDeviceProfile(ByVal devApp As DeviceApplication)
        ' Original indexes of the input NVs replaced by CPs, collected so the NVs are removed
        ' after the loop rather than while the NV collection is being enumerated.
        Dim listIndexes As New ArrayList
        Dim index As Integer
        Dim cp As DeviceCP
        Dim profile As DeviceProfile = devApp.Profile

        If profile Is Nothing Then Exit Sub

        If Not profile.NVs Is Nothing Then
            Dim nv As DeviceNV
            Dim iSrc As JALBERIO.Common.Items.ISource
            Dim iTgt As JALBERIO.Common.Items.ITarget
            For Each nv In profile.NVs
                ' Only input NVs fed by a NetworkCP are converted: a DeviceCP clone takes the NV's
                ' exact position in the source's target list, keeping the target order, and is
                ' added to the profile.
                If nv.Direction = eDirection.Input Then
                    iTgt = nv
                    iSrc = iTgt.Source
                    If TypeOf iSrc Is NetworkCP Then
                        cp = DeviceProfileBuilder.CloneDeviceItem(nv)
                        cp.Source = iSrc
                        index = iSrc.Targets.IndexOf(iTgt)
                        iSrc.Targets.RemoveAt(index)
                        iSrc.Targets.Insert(index, cp)
                        profile.AddItem(cp)
                        listIndexes.Add(nv.Index)
                    End If
                End If
            Next
        End If

        ' The indexes recorded above were read before this renumbering.
        DeviceProfileBuilder.UpdateIndexes(profile)

        Dim removedCount As Int16 = 0
        Dim i As Object
        For Each i In listIndexes
            ' Each removal shifts later NVs down by one, so the recorded index is reduced by the
            ' number already removed: recorded 3 and 7 become RemoveNV(3) then RemoveNV(6), which
            ' works when the recorded indexes are in increasing order.
            profile.RemoveNV(CType(CType(i, Short) - removedCount, Short))
            removedCount = CType(removedCount + 1, Short)
        Next

    End Sub

    ''' <summary>
    ''' Build a DeviceApplication with BasicInfo, DeviceProfile, AppObject and Connections sections.
    ''' </summary>
    Protected Overridable Function BuildDeviceApplication(ByVal el As XmlElement) As DeviceApplication

        Dim oAppObjects As AppObjects
        Dim oDevApp As DeviceApplication = Nothing

        ' Stage order matters: objects need the hardware enum types loaded first, connections need
        ' both the profile and the objects, compatibility lists come after connections, and ports
        ' are built from the finished objects.
        RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceInfo, 0)

        '********************************************************
        '******  HW info: device + channels + connections    ****
        '********************************************************
        Dim oDevice As Device = InnerBuildDevice(Me.moDevBuilder, el)

        '******************************************
        '******  Build HW Enum Type   *************
        '******************************************
        Dim oHwEnumTypes As VariableTypes = If(oDevice Is Nothing, Nothing, moDevBuilder.BuildHwEnumTypes(Me.moTypeBuilder, oDevice.Name))

        RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceInfo, 10)

        ' When no device is resolved, no later stage runs and Nothing is returned.
        If Not oDevice Is Nothing Then

            '********************************************************
            '******  BasicInfo section                           ****
            '********************************************************
            oDevApp = InnerCreateDeviceApplication(el, oDevice)
            miKey += 1
            ' The key is D followed by the counter, e.g. D3 for the third keyed application from
            ' this builder; the profile below receives the same text.
            oDevApp.SetKey(DEV_APP_KEY & miKey)


            '********************************************************
            '******  AppObjects section                          ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingObjects, 10)

            ' Enum types derived from the device name are loaded into the object builder before
            ' any object is parsed from the XML.
            moObjBuilder.LoadTypes(oHwEnumTypes)
            oAppObjects = InnerBuildObjects(oDevApp, moObjBuilder, el)
            ' With the base InnerBuildObjects this loads Nothing.
            oDevApp.LoadObjects(oAppObjects)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingObjects, 60)

            '********************************************************
            '******  DeviceProfile section                       ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceProfile, 60)

            ' Rebuilds the key from miKey, which is unchanged since SetKey, so the profile and the
            ' application carry the same key.
            Dim oDevProfile As DeviceProfile = InnerBuildProfile(DEV_APP_KEY & miKey, el)

            oDevApp.LoadProfile(oDevProfile)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceProfile, 85)

            '********************************************************
            '******  Connections section                         ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingConnections, 85)
            ' The base implementation does nothing, so only subclasses wire profile items to
            ' objects.
            InnerBuildConnections(oDevProfile, oAppObjects, el)
            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingConnections, 90)

            '********************************************************
            '******  Set Compatible list for all links           ****
            '********************************************************
            pSetCompatibleList(oDevProfile)

            '********************************************************
            '******  Port section                                ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingPorts, 90)

            ' Final stage, ending at 100 percent; this path raises no StopLoading state, while the
            ' section builders do.
            InnerBuildPorts(oDevice, oAppObjects, oDevApp)
            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingPorts, 100)

        End If

        Return oDevApp

    End Function

    ''' <summary>
    ''' Set the compatible list for every links.
    ''' </summary>
    ''' <param name="profile"></param>
    Private Sub pSetCompatibleList(ByVal profile As DeviceProfile)
        '********************************************************
        '******  Set Compatible list for all links           ****
        '********************************************************
        Dim oNv As DeviceNV
        Dim oCp As DeviceCP

        ' Input NVs compute their own list, output NVs with a type get the list the type builder
        ' derives from the type ID, untyped outputs and other directions are left as they are, and
        ' every CP computes its own list.
        If Not profile Is Nothing Then

            '*******************
            ' NV
            '*******************
            For Each oNv In profile.NVs
                If oNv.Direction = eDirection.Input Then
                    oNv.CalculateCompList()
                ElseIf oNv.Direction = eDirection.Output Then
                    If Not oNv.Type Is Nothing Then
                        ' The builder's list is turned into text and parsed back into a
                        ' TypeInfoList before being set.
                        oNv.SetNvoCompList(New JALBERIO.FX.Common.TypeInfoList(moTypeBuilder.BuildNVOCompatibleList(oNv.Type.ID).ToString()))
                    End If
                End If
            Next
            '*******************
            ' CP
            '*******************
            For Each oCp In profile.CPs
                oCp.CalculateCompList()
            Next
        End If

    End Sub
#End Region

#Region "DeviceProfile creation"

    ''' <summary>
    ''' Build a DeviceApplication only whit BasicInfo section.
    ''' </summary>
    Private Function _buildBasic(ByVal el As XmlElement) As DeviceApplication

        Dim oDevApp As DeviceApplication = Nothing

        ' Falls back to ApdDeviceBuilder when none was supplied.
        If moDevBuilder Is Nothing Then moDevBuilder = New ApdDeviceBuilder

        Dim oDevice As Device = InnerBuildDevice(moDevBuilder, el)

        If Not oDevice Is Nothing Then

            ' No key, objects or profile are set on this application.
            oDevApp = InnerCreateDeviceApplication(el, oDevice)

        End If

        Return oDevApp

    End Function

    ''' <summary>
    ''' Build DeviceProfile section.
    ''' </summary>
    Public Function _buildDeviceProfile(ByVal el As XmlElement) As DeviceApplication

        Dim oDevApp As DeviceApplication = Nothing


        RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceInfo, 0)

        '********************************************************
        '******  HW info: device + channels + connections    ****
        '********************************************************
        If moDevBuilder Is Nothing Then moDevBuilder = New ApdDeviceBuilder

        Dim oDevice As Device = InnerBuildDevice(moDevBuilder, el)

        '******************************************
        '******  Build HW Enum Type   *************
        '******************************************
        Dim oHwEnumTypes As VariableTypes = If(oDevice Is Nothing, Nothing, moDevBuilder.BuildHwEnumTypes(Me.moTypeBuilder, oDevice.Name))

        RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceInfo, 10)

        If Not oDevice Is Nothing Then

            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceProfile, 10)

            ' No key is assigned and no objects are built; the profile hook receives Nothing as
            ' its key.
            oDevApp = InnerCreateDeviceApplication(el, oDevice)

            '********************************************************
            '******  DeviceProfile section                       ****
            '********************************************************
            Dim oDevProfile As DeviceProfile = InnerBuildProfile(Nothing, el)

            oDevApp.LoadProfile(oDevProfile)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceProfile, 60)

        End If

        ' StopLoading is raised even when no device was resolved.
        RaiseEvent ApplicationLoading(eLoadingState.StopLoading, 100)

        Return oDevApp
    End Function
    ''' <summary>
    ''' Each family supplies the profile parser; devAppKey is the application key, or Nothing when
    ''' only the profile section is built.
    ''' </summary>
    Protected MustOverride Function InnerBuildProfile(ByVal devAppKey As String, ByVal el As System.Xml.XmlElement) As JALBERIO.FX.Profiles.DeviceProfile

    ''' <summary>
    ''' Build DeviceProfileObject section.
    ''' </summary>
    Private Function _buildDeviceProfileObject(ByVal el As XmlElement) As DeviceApplication

        ' Runs the same stages as the full build up to connections, without compatibility lists or
        ' ports, with ApxDeviceBuilder as the fallback device builder and with the profile ending
        ' at 90 and connections at 100 percent.
        Dim oAppObjects As AppObjects
        Dim oDevApp As DeviceApplication = Nothing

        RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceInfo, 0)

        '********************************************************
        '******  HW info: device + channels + connections    ****
        '********************************************************
        If moDevBuilder Is Nothing Then moDevBuilder = New ApxDeviceBuilder

        Dim oDevice As Device = InnerBuildDevice(moDevBuilder, el)
        '******************************************
        '******  Build HW Enum Type   *************
        '******************************************
        Dim oHwEnumTypes As VariableTypes = If(oDevice Is Nothing, Nothing, moDevBuilder.BuildHwEnumTypes(Me.moTypeBuilder, oDevice.Name))

        RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceInfo, 10)

        If Not oDevice Is Nothing Then

            '********************************************************
            '******  BasicInfo section                           ****
            '********************************************************
            oDevApp = InnerCreateDeviceApplication(el, oDevice)
            miKey += 1
            oDevApp.SetKey(DEV_APP_KEY & miKey)

            '********************************************************
            '******  AppObjects section                          ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingObjects, 10)

            moObjBuilder.LoadTypes(oHwEnumTypes)
            oAppObjects = InnerBuildObjects(oDevApp, moObjBuilder, el)
            oDevApp.LoadObjects(oAppObjects)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingObjects, 60)
            '********************************************************
            '******  DeviceProfile section                       ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceProfile, 60)

            Dim oDevProfile As DeviceProfile = InnerBuildProfile(DEV_APP_KEY & miKey, el)

            oDevApp.LoadProfile(oDevProfile)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceProfile, 90)

            '********************************************************
            '******  Connections section                         ****
            '********************************************************
            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingConnections, 90)
            InnerBuildConnections(oDevProfile, oAppObjects, el)
            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingConnections, 100)


        End If

        RaiseEvent ApplicationLoading(eLoadingState.StopLoading, 100)

        Return oDevApp

    End Function

#End Region

#Region "Specific Device builder"

    ''' <summary>
    ''' Build Device description from XML element.
    ''' </summary>
    ''' <param name="devBuilder"></param>
    ''' <param name="el"></param>
    Protected Overridable Function InnerBuildDevice(ByVal devBuilder As DeviceBuilder, ByVal el As XmlElement) As Device

        Dim oDevice As Device = Nothing

        ' Device and FWVersion elements must both exist with a first child; a missing one makes
        ' this dereference throw before any check below.
        Dim sHwDevice As String = el.SelectSingleNode(XML_ELEM_DEVICE_NAME).FirstChild.Value
        Dim sHwFw As String = el.SelectSingleNode(XML_ELEM_DEVICE_FW_VERSION).FirstChild.Value

        If Not moTypeBuilder Is Nothing Then
            ' The NVO table name is set from the device name even when the firmware text is empty
            ' and no device is built.
            moTypeBuilder.SetNVOTableFileName(sHwDevice)
        End If

        ' And evaluates both comparisons; a device is built only when both texts are non-empty.
        If sHwDevice <> "" And sHwFw <> "" Then
            oDevice = devBuilder.Build(sHwDevice, sHwFw)
        End If

        Return oDevice

    End Function

    ''' <summary>
    ''' Create a DeviceApplication object
    ''' </summary>
    ''' <param name="el"></param>
    ''' <param name="dev"></param>
    Protected Overridable Function InnerCreateDeviceApplication(ByVal el As XmlElement, ByVal dev As Device) As DeviceApplication

        Dim oDeviceApp As DeviceApplication
        Dim sPrjName As String = Nothing
        Dim sName As String = Nothing

        'Search the Name
        Dim oNode As XmlNode = el.SelectSingleNode(XML_ELEM_EXPORT)
        ' The Export text becomes the project name given to the constructor; without the element
        ' the one-argument constructor is used.
        If Not oNode Is Nothing Then sPrjName = oNode.FirstChild.Value

        'Search the display name
        Dim oDispNode As XmlNode = el.SelectSingleNode("Name")
        If Not oDispNode Is Nothing Then sName = oDispNode.FirstChild.Value

        If Not sPrjName Is Nothing Then
            oDeviceApp = New DeviceApplication(dev, sPrjName)
        Else
            oDeviceApp = New DeviceApplication(dev)
        End If
        ' Called even when there is no Name element, in which case it passes Nothing.
        oDeviceApp.SetName(sName)

        Return oDeviceApp

    End Function

#End Region

#Region "Specific Object builder"

    ''' <summary>
    ''' Build AppObjects.
    ''' </summary>
    ''' <param name="oDevApp">the DeviceApplication</param>
    ''' <param name="objBuilder">the Object builder</param>
    ''' <param name="el">the XML data</param>
    ''' <returns>An AppObjects</returns>
    ''' <remarks>This function is an interface for all devices inheriting this base class. Specific devices (for a specific family) to implement.</remarks>
    Protected Overridable Function InnerBuildObjects(ByVal oDevApp As DeviceApplication, ByVal objBuilder As ObjectBuilder, ByVal el As XmlElement) As AppObjects
        'Specific devices (for specific families) implement this function
        Return Nothing
    End Function

#End Region

#Region "Specific Event builder"

    ''' <summary>
    ''' Build Events section
    ''' </summary>
    ''' <param name="device"></param>
    ''' <param name="el"></param>
    Protected Overridable Function InnerBuildEvents(ByVal device As Device, ByVal el As XmlElement) As EventsCollection
        'Specific devices (for specific families) implement this function
        Return Nothing
    End Function

#End Region

#Region "Specific Connection builder"

    ''' <summary>
    ''' Build connections section
    ''' </summary>
    ''' <param name="devProfile"></param>
    ''' <param name="objs"></param>
    ''' <param name="el"></param>
    Protected Overridable Sub InnerBuildConnections(ByVal devProfile As DeviceProfile, ByVal objs As AppObjects, ByVal el As XmlElement)

        'Specific devices (for specific families) implement this function
    End Sub

#End Region

#Region "Port builder"

    ''' <summary>
    ''' Build port section
    ''' </summary>
    ''' <param name="device"></param>
    ''' <param name="objs"></param>
    ''' <param name="devApplication"></param>
    Protected Sub InnerBuildPorts(ByVal device As Device, ByVal objs As AppObjects, ByVal devApplication As DeviceApplication)

        ' Signal types are fetched even when objs is Nothing; the port builder pairs them with the
        ' device's hardware ports.
        Dim oSigTypes As Signals.SignalTypes = moDevBuilder.BuildSignals(moTypeBuilder, device.Name)
        Dim oPortBuilder As New PortBuilder(device.HWPorts, oSigTypes)

        If Not objs Is Nothing Then
            pBuildPorts(oPortBuilder, objs, devApplication)
        End If
    End Sub

    ''' <summary>
    ''' Hardware objects produce ports numbered from 0, XTXP objects produce ports numbered after
    ''' those already allocated, and macro objects are searched by a recursive call that starts its
    ''' own counter at the hardware port count again.
    ''' </summary>
    Private Sub pBuildPorts(ByVal portBuilder As PortBuilder, ByVal objs As AppObjects, ByVal devApplication As DeviceApplication)
        Dim oAppObj As AppObject
        Dim oPorts As Ports.Ports = Nothing
        ' Numbering base for XTXP ports: with 8 hardware ports the first XTXP object starts at 8,
        ' and if it yields 2 ports the next starts at 10.
        Dim miNumAInPorts As Integer = CType(devApplication.Device, Device).HWPorts.Count
        If Not objs Is Nothing Then
            For Each oAppObj In objs
                If TypeOf oAppObj Is HWObject Or TypeOf oAppObj Is XTXPObject Then
                    If TypeOf oAppObj Is HWObject Then
                        oPorts = portBuilder.Build(CType(oAppObj, HWObject), 0)
                    ElseIf TypeOf oAppObj Is XTXPObject Then
                        oPorts = portBuilder.Build(CType(oAppObj, XTXPObject), miNumAInPorts)
                        miNumAInPorts += oPorts.Count
                    End If

                    Dim oPort As SWPort
                    For Each oPort In oPorts

                        ' A port matching channel, direction and type already in the application
                        ' is not added again; only an existing AIPort is refreshed from the new
                        ' one, and other existing ports stay unchanged.
                        Dim oPortFromDev As SWPort = devApplication.Ports.Exist(oPort.NumChannel, oPort.Direction, oPort.Type)
                        If oPortFromDev Is Nothing Then
                            If oPort.Type = JALBERIO.Common.Devices.eChannelType.Analog AndAlso oPort.Direction = eDirection.Input Then
                                ' A new analog input is added only when its signal type has a
                                ' non-zero firmware ID; every other new port is added as is.
                                If Not oPort.SignalType.FwID = 0 Then devApplication.Ports.Add(oPort)
                            Else
                                devApplication.Ports.Add(oPort)
                            End If

                        ElseIf Not TypeOf oPortFromDev Is DigitalPort Then
                            If TypeOf oPortFromDev Is AIPort Then
                                Dim port As AIPort = CType(oPortFromDev, AIPort)
                                port.Update(oPort)
                            End If
                        End If

                    Next

                ElseIf TypeOf oAppObj Is MacroObject Then
                    pBuildPorts(portBuilder, CType(oAppObj, MacroObject).AppObjects, devApplication)
                End If
            Next
        End If
    End Sub

#End Region

#Region "Private EVENTS, EVENTS MANAGER & METHODS"

    ''' <summary>
    ''' Return the LoadingBarPercent
    ''' </summary>
    ''' <param name="objName"></param>
    ''' <param name="percent"></param>
    Private Sub moObjBuilder_ObjectLoading(ByVal objName As String, ByVal percent As Integer) Handles moObjBuilder.ObjectLoading

        ' The object builder's value is reported under StartLoadingObjects as it is, without being
        ' mapped into the 10 to 60 range of the surrounding stage events.
        miLoadingPercent = percent
        RaiseEvent ApplicationLoading(eLoadingState.StartLoadingObjects, percent)

    End Sub

#End Region

End Class
End Namespace
