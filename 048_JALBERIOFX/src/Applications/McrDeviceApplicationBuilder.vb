' Overrides three build steps of DeviceApplicationBuilder. The profile is built by
' McrDeviceProfileBuilder for the given device application key, the objects come from the XML
' element through the shared object builder, and connections are wired by a fresh
' ConnectionManager that uses the same type builder.
Imports System.Xml
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices

Namespace JALBERIO.FX.Applications
    Public Class McrDeviceApplicationBuilder
        Inherits DeviceApplicationBuilder
        Public Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal objectBuilder As ObjectBuilder, ByVal deviceBuilder As DeviceBuilder)
            MyBase.New(typeBuilder, objectBuilder, deviceBuilder)
        End Sub
        Protected Overrides Function InnerBuildProfile(ByVal devAppKey As String, ByVal el As System.Xml.XmlElement) As DeviceProfile
            ' A new profile builder is made for each call, tied to the device application key
            ' passed in.
            Dim devBuilder As New McrDeviceProfileBuilder(moTypeBuilder, devAppKey)
            Return devBuilder.Build(el)
        End Function

        Protected Overrides Function InnerBuildObjects(ByVal oDevApp As DeviceApplication, ByVal objBuilder As ObjectBuilder, ByVal el As System.Xml.XmlElement) As AppObjects
            Dim objs As AppObjects = Nothing
            ' A missing element gives Nothing rather than an empty collection.
            If Not el Is Nothing Then
                objs = objBuilder.BuildObjects(oDevApp.Key, el, 1)
            End If
            Return objs
        End Function
        Protected Overrides Sub InnerBuildConnections(ByVal devProfile As DeviceProfile, ByVal objs As AppObjects, ByVal el As System.Xml.XmlElement)
            ' A new manager per call means no connection state carries over between device
            ' applications.
            Dim oConnMgr As New ConnectionManager(moTypeBuilder)
            oConnMgr.Build(DirectCast(devProfile, DeviceProfile), objs, el)
        End Sub
    End Class
End Namespace
