' Builds a DeviceApplication from one XML element and reports progress through the
' ApplicationLoading event, from 0 to 100. The device is built first, and its hardware enum types
' are loaded. Only when the element's Key equals the main device key are services and hardware
' resources added to the device. The application is then filled in a fixed order: objects,
' profile, connections, ports. Connections take both the objects and the profile built before
' them, so that order must hold. The three overridden helpers each look up the same
' AppObjects/O_Macro child and return Nothing, or do nothing, when it is absent.
Imports System.Xml
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Constants
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Applications

''' <summary>
''' Specialises the base device application builder and reuses its builders (moTypeBuilder,
''' moObjBuilder, moDevBuilder) for every step.
''' </summary>
Public Class ApxDeviceApplicationBuilder
    Inherits DeviceApplicationBuilder


#Region "Constants"

    ''' <summary>
    ''' Together with XML_ELEM_OBJ_APPOBJS this forms the relative XPath "AppObjects/O_Macro", which
    ''' all three helper overrides query.
    ''' </summary>
    Private Const XML_ELEM_O_MACRO As String = "O_Macro"
    Private Const XML_ELEM_OBJ_APPOBJS As String = "AppObjects"

    Private Const XML_ELEM_DEV_APP_KEY As String = "Key"
    ''' <summary>
    ''' Only an application whose Key text equals this value gets device services and hardware
    ''' resources added.
    ''' </summary>
    Private Const MAIN_DEVICE_KEY As String = "D1"

#End Region

#Region "Delegates"

    ''' <summary>
    ''' The percent values raised are fixed milestones (0, 10, 30, 70, 80, 90, 95, 100) rather than
    ''' measured progress.
    ''' </summary>
    Public Delegate Sub ApplicationLoadingEventHandler(ByVal state As eLoadingState, ByVal percent As Integer)
    Public Event ApplicationLoading As ApplicationLoadingEventHandler

#End Region

#Region " Constructors... "

    Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal deviceBuilder As DeviceBuilder)
        MyBase.New(typeBuilder, deviceBuilder)
    End Sub

    Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal objectBuilder As ObjectBuilder, ByVal deviceBuilder As DeviceBuilder)
        MyBase.New(typeBuilder, objectBuilder, deviceBuilder)
    End Sub

#End Region

#Region " Public Methods... "

    ''' <summary>
    ''' Returns Nothing when InnerBuildDevice yields no device, but StopLoading at 100 is raised in
    ''' every case.
    ''' </summary>
    Protected Overrides Function BuildDeviceApplication(ByVal el As XmlElement) As DeviceApplication

        Dim devApp As DeviceApplication = Nothing
        Dim objs As AppObjects
        Dim oDev As Devices.Device
        Dim oProfile As Profiles.DeviceProfile
        Dim mainDevAppKey As String = Nothing
        Dim oService As Devices.Services.Services
        Dim oHWResource As Devices.HWResources
        Dim oVts As JALBERIO.Common.Types.VariableTypes

        ' The key comes from the text of the Key child's first node. With no Key element,
        ' mainDevAppKey stays Nothing, so the services branch is skipped and SetKey receives
        ' Nothing.
        If (el.SelectSingleNode(XML_ELEM_DEV_APP_KEY) IsNot Nothing) Then
            mainDevAppKey = el.SelectSingleNode(XML_ELEM_DEV_APP_KEY).FirstChild.Value
        End If


        RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceInfo, 0)

        oDev = InnerBuildDevice(moDevBuilder, el)

        ' oVts is assigned only when a device exists, and it is read later only inside the same
        ' condition.
        If (oDev IsNot Nothing) Then oVts = moDevBuilder.BuildHwEnumTypes(moTypeBuilder, oDev.Name)

        RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceInfo, 10)

        If (oDev IsNot Nothing) Then


            ' In VB a Nothing key compares equal to an empty string, not to "D1", so applications
            ' without a key skip this branch.
            If mainDevAppKey = MAIN_DEVICE_KEY Then
                ' update device capabilities
                oService = moDevBuilder.BuildServices(moTypeBuilder, oDev.Name, oDev.FWVersion)
                oDev.AddServices(oService)
                oHWResource = moDevBuilder.BuildHWResources(moTypeBuilder, oDev.Name, oDev.FWVersion)
                oDev.AddHwResources(oHWResource)
            End If

            ' The key must be set here, because InnerBuildObjects reads devApp.Key.
            devApp = InnerCreateDeviceApplication(el, oDev)
            devApp.SetKey(mainDevAppKey)

            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingObjects, 30)

            ' The hardware enum types go into the shared object builder before InnerBuildObjects
            ' uses that builder.
            moObjBuilder.LoadTypes(oVts)

            ' objs is Nothing when the element has no AppObjects/O_Macro child, and it is passed
            ' on as Nothing to LoadObjects, InnerBuildConnections and InnerBuildPorts.
            objs = InnerBuildObjects(devApp, moObjBuilder, el)

            devApp.LoadObjects(objs)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingObjects, 70)

            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingDeviceProfile, 70)

            ' The profile may be Nothing for the same missing O_Macro reason.
            oProfile = InnerBuildProfile(mainDevAppKey, el)

            devApp.LoadProfile(oProfile)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingDeviceProfile, 80)

            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingConnections, 80)

            ' Needs both the profile and the objects built above, which is why this step comes
            ' after them.
            InnerBuildConnections(oProfile, objs, el)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingConnections, 90)

            RaiseEvent ApplicationLoading(eLoadingState.StartLoadingPorts, 90)

            InnerBuildPorts(oDev, objs, devApp)

            RaiseEvent ApplicationLoading(eLoadingState.StopLoadingPorts, 95)

        End If

        RaiseEvent ApplicationLoading(eLoadingState.StopLoading, 100)

        Return devApp

    End Function


#End Region

#Region " Protected Methods... "

    ''' <summary>
    ''' Builds the profile with a new ApxDeviceProfileBuilder over the O_Macro element, or returns
    ''' Nothing when that element is missing.
    ''' </summary>
    Protected Overrides Function InnerBuildProfile(ByVal devAppKey As String, ByVal el As System.Xml.XmlElement) As DeviceProfile

        Dim oPb As ApxDeviceProfileBuilder
        Dim ret As DeviceProfile = Nothing

        Dim oElOrigin As System.Xml.XmlElement
        Dim sAppObjectsString As String = XML_ELEM_OBJ_APPOBJS + "/" + XML_ELEM_O_MACRO

        'Profile of applications
        oElOrigin = CType(el.SelectSingleNode(sAppObjectsString), System.Xml.XmlElement)
        If Not (oElOrigin Is Nothing) Then

            oPb = New ApxDeviceProfileBuilder(moTypeBuilder)
            ret = oPb.Build(oElOrigin)

        End If

        Return ret

    End Function

    ''' <summary>
    ''' Builds the objects under the application's key from the O_Macro element, or returns Nothing
    ''' when it is missing.
    ''' </summary>
    Protected Overrides Function InnerBuildObjects(ByVal oDevApp As DeviceApplication, ByVal objBuilder As Objects.ObjectBuilder, ByVal el As System.Xml.XmlElement) As Objects.AppObjects

        Dim ret As JALBERIO.FX.Objects.AppObjects = Nothing
        Dim oElOrigin As System.Xml.XmlElement
        Dim sAppObjectsString As String = XML_ELEM_OBJ_APPOBJS + "/" + XML_ELEM_O_MACRO

        'Objects of applications
        oElOrigin = CType(el.SelectSingleNode(sAppObjectsString), System.Xml.XmlElement)
        If Not (oElOrigin Is Nothing) Then
            ret = objBuilder.BuildObjects(oDevApp.Key, oElOrigin, 1)
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Wires the profile and objects through the DeviceProfile overload of ConnectionManager.Build.
    ''' When O_Macro is missing, no connections are made.
    ''' </summary>
    Protected Overrides Sub InnerBuildConnections(ByVal devProfile As Profiles.DeviceProfile, ByVal objs As Objects.AppObjects, ByVal el As System.Xml.XmlElement)

        Dim oCm As ConnectionManager
        Dim oElOrigin As System.Xml.XmlElement
        Dim sAppObjectsString As String = XML_ELEM_OBJ_APPOBJS + "/" + XML_ELEM_O_MACRO

        'Profile of applications
        oElOrigin = CType(el.SelectSingleNode(sAppObjectsString), System.Xml.XmlElement)

        If Not (oElOrigin Is Nothing) Then

            oCm = New ConnectionManager(moTypeBuilder)
            oCm.Build(CType(devProfile, DeviceProfile), objs, oElOrigin)

        End If

    End Sub


#End Region

End Class

End Namespace
