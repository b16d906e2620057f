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

    ''' <summary>
    ''' The host's compilers verb on the sample: SetDBPath, then CompileExtendedArea with the application as FX Builder
    ''' hands it over (services area with its address book, trends area) and its points' references; then
    ''' CompileN2Object on its DX-9100 and N2 Open (VAV) gateway objects and CompileIomObject on its XM07 module's object.
    ''' </summary>
    <Fact()> _
    Public Sub TheCompilersVerbWritesTheSamplesExtendedArea()
        Dim output As String = Path.GetTempFileName()
        Assert.Equal(0, FxBuilderHost.Program.Main(New String() {"compilers", Path.Combine(DataPath, "Samples", "AHUSampleGateway.apd"), output}))

        Dim result As New XmlDocument()
        result.Load(output)
        File.Delete(output)
        Dim fixedArea As String = result.SelectSingleNode("ExtendedApplication/ExportExtended/Section[@Description='GlobalFixedArea']").InnerText
        ' The events area: the user event's descriptor with the reference of CP2 (permanent, 6001), the system event's
        ' with none.
        Assert.Contains("196001001A", fixedArea)
        Assert.Contains("190000001F", fixedArea)
        ' The trends' names.
        Assert.Contains("537570706C792074656D7065726174757265", fixedArea)
        ' The device's resources: the modem (dial 0, baud rate code 4, auto baud, 2 rings; 3 retries; ATZ) and the
        ' RS232 port (baud rate code 3; no flow control, stop bits 1, 8 data bits, no parity).
        Dim variableArea As String = result.SelectSingleNode("ExtendedApplication/ExportExtended/Section[@Description='GlobalVariableArea']").InnerText
        Assert.Contains("4A6041545A00", variableArea)
        Assert.EndsWith("030C", variableArea)
        Assert.NotNull(result.SelectSingleNode("ExtendedApplication/AddressBook/Parameters"))

        result.Load(Path.ChangeExtension(output, ".objects.xml"))
        File.Delete(Path.ChangeExtension(output, ".objects.xml"))
        ' DX1: 26 fixed bytes, the AI read and its high alarm limit (30 degrees, 0BB8): 37 (25) bytes, at address 5.
        Dim n2 As String = result.SelectSingleNode("Objects/N2Object[@Name='DX1']").InnerText
        Assert.Equal("0025", n2.Substring(6, 4))
        Assert.Equal("05", n2.Substring(46, 2))
        Assert.EndsWith("00380BB8", n2)
        ' VAV1, an N2 Open device (no master controller named) at address 7: N2 Open protocol, one device, its zone
        ' temperature read (a float, region 1, item 0, attribute 3): 31 (1F) bytes.
        Dim vav As String = result.SelectSingleNode("Objects/N2Object[@Name='VAV1']").InnerText
        Assert.Equal("001F", vav.Substring(6, 4))
        Assert.Equal("0101", vav.Substring(14, 4))
        Assert.Equal("07", vav.Substring(46, 2))
        Assert.EndsWith("1400000300", vav)
        ' The module at address 3: no input linked, its two outputs and its setup attribute (value 3).
        Dim iom As XmlElement = CType(result.SelectSingleNode("Objects/IomObject[@Name='AHU inputs']"), XmlElement)
        Assert.Equal(New String() {"46", "34"}, New String() {iom.GetAttribute("CDB"), iom.GetAttribute("DDB")})
        Assert.Contains("FF000201", iom.InnerText)
        Assert.EndsWith("03", iom.InnerText)
    End Sub

    ''' <summary>
    ''' Sys91: FX Builder compiles a DX-9100 gateway object (device address 5; an AO written from the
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
