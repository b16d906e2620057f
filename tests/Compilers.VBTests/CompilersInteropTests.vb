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

    ''' <summary>
    ''' G6/G13 Sys91: FX Builder compiles a DX-9100 gateway object (device address 5; an AO written from the
    ''' application, the AI read, its high alarm limit set to 30) with CompileN2Object: the Sys91 block comes back,
    ''' its header, counts, offsets, device selection and one descriptor per item with the module's resource number.
    ''' </summary>
    <Fact()> _
    Public Sub ASys91GatewayObjectCompilesToItsBlock()
        Dim interop As New CompilersInterop()
        interop.SetDBPath(DataPath)
        Dim obj As String = "<O_GATEWAY_ID DevType=""Sys91"" DevSubType=""DX"" DevAddr=""5"" DevKey=""K1"">" & _
            "<Inputs>" & _
            "<Address ProtocolReference="""" Protocol=""0"" Mode=""0"" IsConnected=""0"" LinkReference=""0000"" SNVTCompatibleList=""10175"" />" & _
            "<Disable ProtocolReference="""" Protocol=""0"" Mode=""0"" IsConnected=""0"" LinkReference=""0000"" SNVTCompatibleList=""10149"" />" & _
            "<AO1_AO ProtocolReference=""2,144,0"" Protocol=""0"" Mode=""1"" IsConnected=""1"" LinkReference=""4002"" />" & _
            "</Inputs>" & _
            "<Outputs><AI1_AI SNVTType=""105"" ProtocolReference=""1,32,0"" Mode=""1"" /></Outputs>" & _
            "<Attributes><AI1_HIL SNVTType=""105"" ProtocolReference=""2,32,6"" Protocol=""0"" Mode=""0"" Value=""30"" /></Attributes>" & _
            "</O_GATEWAY_ID>"

        interop.CompileN2Object(obj)

        ' 26 fixed bytes, an 8-byte input, a 5-byte output and a 6-byte attribute: 45 (2D) bytes.
        Assert.Equal(90, obj.Length)
        Assert.Equal("002D", obj.Substring(6, 4))
        ' Open protocol, 1 input, 1 output, 1 attribute; their descriptors at 26, 34 and 39.
        Assert.Equal("00010000FF010101001A00220027", obj.Substring(14, 28))
        ' Device selection: the device address between the Address and Disable inputs.
        Assert.Equal("05", obj.Substring(46, 2))
        ' Resource numbers: module base address plus attribute offset (hex), 0144, 0032 and 0038; the input carries
        ' the application point it is written from (4002), the limit its value (30 degrees, 0BB8).
        Assert.Equal("014440020000", obj.Substring(56, 12))
        Assert.Equal("0032", obj.Substring(72, 4))
        Assert.Equal("00380BB8", obj.Substring(82, 8))
    End Sub

End Class
