' Specialises the device application builder for simulation by pointing each build step at the
' Macro child of the given element. Objects are built in the physical scope only when a Macro node
' exists. The profile and connections are built from that node by dedicated builders sharing the
' inherited type builder. Events are not built at all.
Imports System.Xml
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Applications
    Public Class SimDeviceApplicationBuilder
        Inherits DeviceApplicationBuilder

        Public Event ApplicationLoading(ByVal state As eLoadingState, ByVal percent As Integer)
        Private Const XML_ELEM_EXPORT As String = "Export"
        Private Const XML_ELEM_MAIN_MACRO As String = "Macro"
        Private Const XML_ELEM_EVENTS As String = "EventsCollection"

        Public Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal objectBuilder As ObjectBuilder, ByVal deviceBuilder As DeviceBuilder)
            MyBase.New(typeBuilder, objectBuilder, deviceBuilder)
        End Sub

        ''' <summary>
        ''' Returns Nothing when the element has no Macro child, so no objects are built.
        ''' </summary>
        Protected Overrides Function InnerBuildObjects(ByVal oDevApp As DeviceApplication, ByVal objBuilder As ObjectBuilder, ByVal el As XmlElement) As AppObjects
            Dim oAppObjs As AppObjects = Nothing
            If el.SelectSingleNode(XML_ELEM_MAIN_MACRO) IsNot Nothing Then
                oAppObjs = objBuilder.BuildObjects(oDevApp.Key, el.SelectSingleNode(XML_ELEM_MAIN_MACRO), eScope.Physical)
            End If
            Return oAppObjs
        End Function

        Protected Overrides Function InnerBuildProfile(ByVal devAppKey As String, ByVal el As XmlElement) As Profiles.DeviceProfile
            Dim devProfile As Profiles.DeviceProfile
            Dim simProfBuilder As New SimDeviceProfileBuilder(moTypeBuilder, devAppKey)
            ' The Macro node is passed even when absent, in which case SelectSingleNode gives
            ' Build Nothing.
            devProfile = CType(simProfBuilder, DeviceProfileBuilder).Build(el.SelectSingleNode(XML_ELEM_MAIN_MACRO))
            Return devProfile
        End Function
        Protected Overrides Function InnerBuildEvents(ByVal device As JALBERIO.FX.Devices.Device, ByVal el As System.Xml.XmlElement) As JALBERIO.FX.Events.EventsCollection
            ' Always yields Nothing, so this builder produces no events collection.
            Return Nothing
        End Function

        Protected Overrides Sub InnerBuildConnections(ByVal devProfile As Profiles.DeviceProfile, ByVal objs As AppObjects, ByVal el As XmlElement)
            ' Each call creates a new ConnectionManager over the shared type builder, which links
            ' profile and objects using the Macro node.
            Dim oConnBuilder As New ConnectionManager(moTypeBuilder)

            oConnBuilder.Build(CType(devProfile, JALBERIO.FX.Profiles.DeviceProfile), objs, el.SelectSingleNode(XML_ELEM_MAIN_MACRO))
        End Sub
    End Class
End Namespace
