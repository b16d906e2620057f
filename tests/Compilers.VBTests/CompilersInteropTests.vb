Imports System.IO
Imports System.Xml
Imports JALBERIO.FX.Interop.Compilers
Imports Xunit

' FactoryRepository (050) fills its factory table on first use without a lock: the tests of this assembly run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 014 CompilersInterop as the host calls it: SetDBPath, then CompileExtendedArea with the application XML
''' and the references of its points.
''' </summary>
Public Class CompilersInteropTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    Private Shared Function SampleWithPoints() As XmlDocument
        Dim apx As New XmlDocument()
        apx.Load(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))
        ' The host's application XML names each point's item key beside its point key.
        For Each point As XmlElement In apx.SelectNodes("Configuration/ApplicationProfile/ApPoint")
            point.SetAttribute("ItemKey", point.GetAttribute("Key"))
        Next
        Dim points As XmlDocumentFragment = apx.CreateDocumentFragment()
        points.InnerXml = "<ApplicationPoints>" & _
            "<Point Key=""PGeneric_Profile\CPS\CP2"" Reference=""4102"" Type=""108"" />" & _
            "<Point Key=""PGeneric_Profile\NVS\NV1"" Reference=""4002"" Type=""105"" />" & _
            "<Point Key=""PGeneric_Profile\NVS\NV2"" Reference=""4004"" Type=""105"" />" & _
            "</ApplicationPoints><DevicePoints />"
        apx.DocumentElement.AppendChild(points)
        Return apx
    End Function

    <Fact()> _
    Public Sub TheSampleCompilesToAnExtendedAreaWithItsEventsArea()
        Dim interop As New CompilersInterop()
        interop.SetDBPath(DataPath)
        Dim apx As XmlDocument = SampleWithPoints()
        apx.DocumentElement.RemoveChild(apx.SelectSingleNode("Configuration/Trends_Area"))

        Dim result As New XmlDocument()
        result.LoadXml(interop.CompileExtendedArea(apx.OuterXml, ""))

        Dim fixedArea As XmlNode = result.SelectSingleNode("ExtendedApplication/ExportExtended/Section[@Description='GlobalFixedArea']")
        ' The events area: the user event's two states, each a descriptor with the point's reference 4102.
        Assert.Contains("194102001A", fixedArea.InnerText)
        Assert.Contains("194102001F", fixedArea.InnerText)
        Assert.Equal(3, result.SelectNodes("ExtendedApplication/ExportExtended/Section").Count)
    End Sub

End Class
