Imports System.IO
Imports System.Xml
Imports JALBERIO.Common
Imports JALBERIO.Common.Items
Imports JALBERIO.FX
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' The events of the sample application compiled as the events plug-in compiles them (003
''' UIPlugInManager.Compile): with the device's services and the host's point references.
''' </summary>
Public Class EventsCompilerTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    <Fact()> _
    Public Sub TheSampleEventsCompileToDescriptorsWithTheirReferencesOffsetsAndPriorities()
        Dim db As DBConnections = DBConnections.CreateInstance(DataPath)
        Dim sample As New XmlDocument()
        sample.Load(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))
        Dim events As EventsCollection = New EventMngrAttrBase().Build(CType(sample.SelectSingleNode("Configuration/Events"), XmlElement))
        Dim points As New XmlDocument()
        points.LoadXml("<ApplicationPoints><Point Key=""PGeneric_Profile\CPS\CP2"" Reference=""4102"" Type=""108"" /></ApplicationPoints>")
        ' FX15 V2_0 services in order: E-mail, SMS, printer.
        Dim services As Services.Services = New XmlDeviceBuilder(db.DevicesPath).BuildServices(TypeBuilderEx.GetInstance(db.SNVTFile), "FX15", "V2_0")

        Dim area As EventsArea = New DistributedEventsCompiler(New CompileDictionary(points.DocumentElement), services).CompileEventsArea(events)

        Dim tables As New List(Of String)
        For Each table As CDBTable In area.Tables
            tables.Add(ExportManager.ByteToHex(table.Area))
        Next
        Assert.Equal(New String() { _
            "0102", _
            "02" & "19" & "4102" & "001A" & "122134000000" & _
            "00" & "19" & "4102" & "001F" & "221134000000", _
            "02" & "0100" & "0300"}, tables.ToArray())
    End Sub

End Class
