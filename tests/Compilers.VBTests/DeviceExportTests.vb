Imports System.IO
Imports System.Xml
Imports JALBERIO.Common
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.Interop.Compilers
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' The whole sample application compiled to hex: the controller's control application area as the
''' simulator exports it (008: ApplicationManager.LoadApplication, ApplicationCompiler.ExportDeviceApplication),
''' and the extended area with its events and trends as 014 CompilersInterop has ApplicationCompiler compile it.
''' </summary>
Public Class DeviceExportTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    <Fact()> _
    Public Sub TheSampleApplicationCompilesToTheHexOfItsControlAndExtendedAreas()
        Dim db As DBConnections = DBConnections.CreateInstance(DataPath)
        Dim sample As String = Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd"))
        Dim app As Application = New ApplicationManager(Path.Combine(DataPath, "Types"), Path.Combine(DataPath, "Devices"), Path.Combine(DataPath, "Objects")).LoadApplication(sample)
        For Each cp As DeviceCP In CType(app.DeviceApplications(0).Profile, DeviceProfile).CPs
            cp.Value = CType(cp.Source, NetworkItem).Value
        Next

        Dim export As String = ApplicationCompiler.ExportDeviceApplication(TypeBuilderEx.GetInstance(db.SNVTFile), app.DeviceApplications(0))

        ' Objects table: the AI (id 2000) on channel 1 with setup 9 (PT1000).
        Assert.Contains("07D0" & "01" & "09", export)
        ' NVs table: nvoSupplyTemp takes the AI's output (object 0, output 0), nvoValvePos the PID's (object 1).
        Assert.Contains("0003" & "000000000008" & "0000" & "4000" & "0209" & "0002" & "4001" & "0309", export)
        ' CPs table, then the CP values: Setpoint 21.00 (0x0834), HvacMode 1.
        Assert.EndsWith("0002" & "02000000" & "01000002" & "083401", export)

        ' The extended area, with the sample's trends.
        Dim apx As New XmlDocument()
        apx.Load(sample)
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
        Dim interop As New CompilersInterop()
        interop.SetDBPath(DataPath)
        Dim result As New XmlDocument()
        result.LoadXml(interop.CompileExtendedArea(apx.OuterXml, ""))

        Dim fixedArea As String = result.SelectSingleNode("ExtendedApplication/ExportExtended/Section[@Description='GlobalFixedArea']").InnerText
        ' After the events area, the trends area: version 1, option 0x14 (buffer full not broadcast,
        ' end mode 1 = stop), and the trends' names at its end.
        Assert.Contains("0201000300" & "0114", fixedArea)
        Assert.Contains("537570706C792074656D706572617475726500" & "53706163652074656D706572617475726500", fixedArea)
    End Sub

End Class
