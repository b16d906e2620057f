Imports System.Xml
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Devices
    ''' <summary>
    ''' Base of the device builders of the VB tools: reads a device model with its signals, hardware
    ''' enums, services and resources, and applies saved services and resources to them.
    ''' </summary>
    Public MustInherit Class DeviceBuilder

        Public MustOverride Function Build(ByVal DeviceName As String, ByVal FWVersion As String) As Device

        Public MustOverride Function BuildSignals(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String) As Signals.SignalTypes

        Public MustOverride Function BuildHwEnumTypes(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String) As VariableTypes

        Public MustOverride Function BuildServices(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String, ByVal fwVersion As String) As Services.Services

        Public MustOverride Function BuildHWResources(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String, ByVal fwVersion As String) As HWResources

        Public MustOverride Sub UpdateServices(ByVal services As Services.Services, ByVal serviceEl As XmlElement, ByVal typeBuilder As TypeBuilderEx)

        Public MustOverride Sub UpdateResources(ByVal resources As HWResources, ByVal serviceEl As XmlElement, ByVal typeBuilder As TypeBuilderEx)

        ''' <summary>
        ''' Adds the local and remote display templates listed under the firmware version node, read
        ''' as the device parser reads them.
        ''' </summary>
        Protected Sub AddDisplaysToDevice(ByVal fwVersionNode As XmlNode, ByVal device As Device)
            Dim parser As New Parsers.DeviceParser5(Nothing)
            parser.AddDisplaysToDevice(fwVersionNode, device)
        End Sub

    End Class
End Namespace
