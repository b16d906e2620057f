Imports System.IO
Imports System.Xml
Imports JALBERIO.Common
Imports JALBERIO.Common.Express
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Profiles
Imports Xunit

''' <summary>
''' The sample application of Data/Samples, loaded and saved back the way FX Builder Express does it
''' (017 Server.LoadApplication / SaveApplication).
''' </summary>
Public Class ApplicationManagerTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    Private Shared Function Manager() As ApplicationManager
        ' The device builder of the application files reads the Devices folder of the database.
        DBConnections.CreateInstance(DataPath)
        Return New ApplicationManager(Path.Combine(DataPath, "Types"), Path.Combine(DataPath, "Devices"), Path.Combine(DataPath, "Objects"))
    End Function

    Private Shared Function Item(ByVal app As IExpressApplication, ByVal name As String) As NetworkItem
        For Each oItem As NetworkItem In app.NetworkProfile.NetworkItems
            If oItem.Name = name Then Return oItem
        Next
        Return Nothing
    End Function

    Private Shared Function Names(ByVal items As IEnumerable) As String()
        Dim result As New List(Of String)
        For Each oItem As JALBERIO.Common.Items.IApplicationItem In items
            result.Add(oItem.Name)
        Next
        Return result.ToArray()
    End Function

    <Fact()> _
    Public Sub TheSampleApplicationLoadsAndSavesBackWithItsPointsEventsAndTrends()
        Dim sample As String = Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd"))
        Dim app As IExpressApplication = Manager().LoadExpressApplication(sample)

        Assert.True(app.IsNewApplication)
        Assert.Equal(New String() {"nviSpaceTemp", "nvoSupplyTemp", "nvoValvePos", "nciSetpoint", "nciHvacMode"}, Names(app.NetworkProfile.NetworkItems))
        Dim devApp As DeviceApplication = CType(app.DeviceApplications(0), DeviceApplication)
        Assert.Equal("FX15", devApp.Device.Name)
        ' The device inputs fed by network CPs became device CPs; the others stay NVs.
        Dim profile As DeviceProfile = CType(devApp.Profile, DeviceProfile)
        Assert.Equal(New String() {"SpaceTemp", "SupplyTemp", "ValvePos"}, Names(profile.NVs))
        Assert.Equal(New String() {"Setpoint", "HvacMode"}, Names(profile.CPs))
        Assert.Same(Item(app, "nciSetpoint"), CType(profile.CPs(0), DeviceCP).Source)
        Assert.Equal(1, app.CDBAreas.Count)

        ' The user changes a point, then the application is saved over a copy of its file.
        Dim setpoint As NetworkItem = Item(app, "nciSetpoint")
        setpoint.Value = setpoint.Type.CreateValue("23.5")
        Dim target As String = Path.Combine(Path.Combine(Path.GetTempPath(), "apd_" & Guid.NewGuid().ToString("N")), "AHUSample.apd")
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        Dim srcDoc As New XmlDocument()
        srcDoc.Load(sample)
        Manager().SaveExpressApplication(app, srcDoc, target)

        Dim saved As IExpressApplication = Manager().LoadExpressApplication(target)
        Assert.Equal(Names(app.NetworkProfile.NetworkItems), Names(saved.NetworkProfile.NetworkItems))
        Assert.Equal("23.5", Item(saved, "nciSetpoint").Value.ToString())
        Assert.Equal(Item(app, "nciHvacMode").Value.ToString(), Item(saved, "nciHvacMode").Value.ToString())
        Assert.True(File.Exists(Path.ChangeExtension(target, ".txt")))

        ' Events and trends travel with the file and read back through their own builders.
        Dim savedDoc As New XmlDocument()
        savedDoc.Load(target)
        Dim events As JALBERIO.FX.Events.EventsCollection = New JALBERIO.FX.Events.EventMngrAttrBase().Build(CType(savedDoc.SelectSingleNode("Configuration/Events"), XmlElement))
        Assert.Equal(2, events.Count)
        Dim trends As JALBERIO.FX.Trends.TrendsCollection = New JALBERIO.FX.Trends.TrendMngrAttrBase().Build(CType(savedDoc.SelectSingleNode("Configuration/Trends_Area"), XmlElement))
        Assert.Equal(2, trends.Count)
        Assert.Equal("PGeneric_Profile\NVS\NV1", trends(1).Key)
    End Sub

    ''' <summary>
    ''' The loaders of a new-version file name the application after its Name element.
    ''' </summary>
    <Fact()> _
    Public Sub TheLoadersNameTheApplicationAfterItsNameElement()
        Dim sample As String = Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd"))
        Assert.Equal("AHU Sample", CType(Manager().LoadExpressApplication(sample), Application).Name)
        Assert.Equal("AHU Sample", Manager().LoadApplication(sample, eApplicationSection.NetProfile_DeviceApps_DevProfile).Name)
        Dim n2 As Byte() = IO.File.ReadAllBytes(Path.Combine(DataPath, Path.Combine("Samples", "AHUSampleN2.apd")))
        Assert.Equal("AHU Sample N2", CType(Manager().LoadCommProN2Application(n2), Application).Name)
    End Sub

    ''' <summary>
    ''' LoadApplication builds the objects too: the device items take their links to the objects'
    ''' inputs and outputs (the interfaces of the VB objects) beside those to the network points.
    ''' </summary>
    <Fact()> _
    Public Sub LoadApplicationLinksTheDeviceItemsToTheObjects()
        Dim app As Application = Manager().LoadApplication(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))

        Dim devApp As DeviceApplication = app.DeviceApplications(0)
        Assert.Equal("D1", devApp.Key)
        Dim profile As DeviceProfile = CType(devApp.Profile, DeviceProfile)
        Dim setpoint As DeviceCP = CType(profile.CPs(0), DeviceCP)
        Assert.Same(app.NetworkProfile.RetrieveItem("PGeneric_Profile\CPS\CP1"), setpoint.Source)
        Dim remoteSetpoint As JALBERIO.FX.Objects.Input = CType(CType(setpoint, JALBERIO.FX.ISource).Targets.Item(0), JALBERIO.FX.Objects.Input)
        Assert.Equal("RemoteSetpoint", remoteSetpoint.Name)
        Dim valvePos As DeviceNV = CType(profile.NVs(2), DeviceNV)
        Dim pidOutput As JALBERIO.FX.Objects.Output = CType(CType(valvePos, JALBERIO.FX.ITarget).Source, JALBERIO.FX.Objects.Output)
        Assert.Equal("Output", pidOutput.Name)
        Assert.Same(valvePos, pidOutput.Targets.Cast(Of Object)().Single())
    End Sub

    ''' <summary>
    ''' An object output retyped to a struct gets one field per struct member, each with the
    ''' output's visibility and firmware info.
    ''' </summary>
    <Fact()> _
    Public Sub AnOutputRetypedToAStructGivesFieldsWithItsVisibilityAndFWInfo()
        Dim app As Application = Manager().LoadApplication(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))
        Dim valvePos As DeviceNV = CType(CType(app.DeviceApplications(0).Profile, DeviceProfile).NVs(2), DeviceNV)
        Dim pidOutput As JALBERIO.FX.Objects.Output = CType(CType(valvePos, JALBERIO.FX.ITarget).Source, JALBERIO.FX.Objects.Output)
        Assert.True(pidOutput.IsVisible)

        pidOutput.UpdateType(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(DBConnections.GetInstance().SNVTFile).Build("95"))

        Assert.Equal(2, pidOutput.Fields.Count)
        Dim field As JALBERIO.FX.Objects.Output = CType(pidOutput.Fields(1), JALBERIO.FX.Objects.Output)
        Assert.Equal("state", field.Name)
        Assert.True(field.IsVisible)
        Assert.Same(pidOutput.FWInfo, field.FWInfo)
    End Sub

    ''' <summary>
    ''' A connection whose target is of a kind the connections do not link (here a CP) links nothing;
    ''' the entries before it keep their links.
    ''' </summary>
    <Fact()> _
    Public Sub AConnectionToAnUnlinkableKindOfItemLeavesTheEarlierLinks()
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))
        Dim extra As XmlDocumentFragment = doc.CreateDocumentFragment()
        extra.InnerXml = "<Item><Source><Type>8</Type><Index>0</Index><SubIndex>0</SubIndex></Source><Target><Type>3</Type><Index>0</Index><SubIndex>0</SubIndex></Target></Item>"
        doc.SelectSingleNode("Configuration/Connections").AppendChild(extra)
        Dim file As String = Path.Combine(Path.GetTempPath(), "apd_" & Guid.NewGuid().ToString("N") & ".apd")
        doc.Save(file)
        Try
            Dim app As Application = Manager().LoadApplication(file)

            Dim profile As DeviceProfile = CType(app.DeviceApplications(0).Profile, DeviceProfile)
            Dim valvePos As JALBERIO.Common.Items.ITarget = CType(app.NetworkProfile.RetrieveItem("PGeneric_Profile\NVS\NV3"), JALBERIO.Common.Items.ITarget)
            Assert.Same(profile.NVs(2), valvePos.Source)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
