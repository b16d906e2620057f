Imports System.IO
Imports System.Xml
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' The application profile of an FX15 application, read and written back by the builders the
''' application loader uses, and the FX15 profile shipped in Data/Profiles.
''' </summary>
Public Class NetworkProfileBuilderTests

    ''' <summary>
    ''' The Data folder copied beside the test assembly, which holds Types/SNVTs.xml and
    ''' Profiles/FX15.xml.
    ''' </summary>
    Private Shared ReadOnly DataFolder As String = _
        Path.Combine(Path.GetDirectoryName(GetType(NetworkProfileBuilderTests).Assembly.Location), "Data")

    ''' <summary>
    ''' Each builder below gets the SNVT type table from TypeBuilderEx.GetInstance and resolves
    ''' numeric type IDs such as 105 and 109 through it.
    ''' </summary>
    Private Shared Function Types() As TypeBuilderEx
        Return TypeBuilderEx.GetInstance(Path.Combine(DataFolder, "Types", "SNVTs.xml"))
    End Function

    ' An .apd ApplicationProfile as the application saves it: two NVs, then a permanent CP.
    Private Const APD_TEXT As String = _
        "<Configuration><Name>Room1</Name><ApplicationProfile>" & _
        "<ApPoint Key=""P1"" Name=""nviSpaceTemp"" Direction=""In"" Type=""105""><ExtendedInfo Location=""10;20"" ExportIndex=""0"" /></ApPoint>" & _
        "<ApPoint Key=""P2"" Name=""nvoOccupancy"" Direction=""Out"" Type=""109""><ExtendedInfo Location=""10;60"" ExportIndex=""1"" /></ApPoint>" & _
        "<ApPoint Key=""P7"" Name=""nciSetpoint"" Direction=""In"" Type=""105"" Value=""21.5"" Permanent=""1""><ExtendedInfo Location=""200;20"" ExportIndex=""2"" /></ApPoint>" & _
        "</ApplicationProfile></Configuration>"

    <Fact>
    Public Sub ApdProfile_IsBuiltIntoNVsAndCPs_AndSavedBackAsRead()
        ' A unique name per run, with the .apd extension this builder is given as a path.
        Dim file As String = Path.Combine(Path.GetTempPath(), "room1_" & Guid.NewGuid().ToString("N") & ".apd")
        System.IO.File.WriteAllText(file, APD_TEXT)

        ' ApPoints with Permanent="1" are expected among the CPs and the others among the NVs, in
        ' file order.
        Dim profile As NetworkProfile = New ApdNewNetworkProfileBuilder(Types()).Build(file)

        Assert.Equal(New String() {"nviSpaceTemp", "nvoOccupancy"}, profile.NVs.Select(Function(i) i.Name).ToArray())
        Assert.Equal(New String() {"P1", "P2"}, profile.NVs.Select(Function(i) i.PointKey).ToArray())
        ' Key and PointKey differ. The ApPoint's Key attribute (P2) is kept as PointKey, while Key
        ' is expected as PGeneric_Profile\NVS\NV2, the profile's second NV; the CP below is
        ' likewise CP1.
        Assert.Equal("PGeneric_Profile\NVS\NV2", profile.NVs(1).Key)
        Assert.Equal(eDirection.Output, profile.NVs(1).Direction)
        Dim cp As NetworkCP = DirectCast(profile.CPs(0), NetworkCP)
        ' ExportIndex comes from ExtendedInfo as a Short, 2, and the Value attribute is read as
        ' the number 21.5.
        Assert.Equal(New Object() {"nciSetpoint", "P7", "PGeneric_Profile\CPS\CP1", CShort(2), 21.5}, _
                     New Object() {cp.Name, cp.PointKey, cp.Key, cp.ExportIndex, DirectCast(cp.Value, INumericValue).ToNumeric()})
        ' RetrieveItem finds the item by point key and returns the very object the CP list holds.
        Assert.Same(cp, profile.RetrieveItem("P7"))

        Dim doc As New XmlDocument()
        doc.LoadXml(APD_TEXT)
        ' Save is given the document the text came from. The node it returns must hold the same
        ' inner XML as the ApplicationProfile node that XML_APP_PROFILE selects, so points,
        ' attributes and nesting all round-trip.
        Dim saved As XmlNode = ApdNewNetworkProfileBuilder.Save(doc, profile)
        Assert.Equal(doc.SelectSingleNode(ApdNewNetworkProfileBuilder.XML_APP_PROFILE).InnerXml, saved.InnerXml)
    End Sub

    ' A schedule NV whose event1.status and event2.status fields, in two nested structs, have
    ' enum overrides: both sit under one TypeOverride wrapper.
    Private Const APD_STRUCT_OVERRIDE_TEXT As String = _
        "<Configuration><Name>Room1</Name><ApplicationProfile>" & _
        "<ApPoint Key=""P1"" Name=""nviOccSchedule"" Direction=""In"" Type=""40050""><ExtendedInfo Location=""10;20"" ExportIndex=""0"">" & _
        "<TypeOverride Type=""Struct""><Fields>" & _
        "<Field Name=""event1.status"" Type=""Enum""><States><State Value=""0"" Name=""Occupied"" /><State Value=""1"" Name=""Unoccupied"" /></States></Field>" & _
        "<Field Name=""event2.status"" Type=""Enum""><States><State Value=""0"" Name=""Occupied"" /><State Value=""1"" Name=""Unoccupied"" /></States></Field>" & _
        "</Fields></TypeOverride></ExtendedInfo></ApPoint>" & _
        "</ApplicationProfile></Configuration>"

    ''' <summary>
    ''' The overrides of event1.status and event2.status lie in two different nested structs. Both
    ''' must come back under the single TypeOverride wrapper they were read from, not one wrapper
    ''' per struct.
    ''' </summary>
    <Fact>
    Public Sub ApdProfile_OverridesInSeveralNestedStructs_AreSavedBackUnderOneTypeOverride()
        Dim file As String = Path.Combine(Path.GetTempPath(), "room1_" & Guid.NewGuid().ToString("N") & ".apd")
        System.IO.File.WriteAllText(file, APD_STRUCT_OVERRIDE_TEXT)

        Dim profile As NetworkProfile = New ApdNewNetworkProfileBuilder(Types()).Build(file)

        Dim doc As New XmlDocument()
        doc.LoadXml(APD_STRUCT_OVERRIDE_TEXT)
        Dim saved As XmlNode = ApdNewNetworkProfileBuilder.Save(doc, profile)
        Assert.Equal(doc.SelectSingleNode(ApdNewNetworkProfileBuilder.XML_APP_PROFILE).InnerXml, saved.InnerXml)
    End Sub

    ' An NV profile as Data/Profiles holds it, in a file without extension; the second NV has no
    ' Direction, Visible, Mandatory or ConnectionIndex element.
    Private Const NV_PROFILE_TEXT As String = _
        "<NetworkProfile><Name>Room2</Name><Description>Room</Description><NVs>" & _
        "<nviSpaceTemp><Direction>Input</Direction><Visible>True</Visible><Mandatory>True</Mandatory><SNVTType>105</SNVTType><Priority>False</Priority><SISD></SISD><ConnectionIndex>4</ConnectionIndex></nviSpaceTemp>" & _
        "<nvoSupplyTemp><SNVTType>105</SNVTType></nvoSupplyTemp>" & _
        "</NVs></NetworkProfile>"

    <Fact>
    Public Sub NVProfile_FromAFileWithoutExtension_GivesAnNVWithoutElementsTheDefaults()
        ' There is no extension on the name; the XML builder is expected to read the file all the
        ' same.
        Dim file As String = Path.Combine(Path.GetTempPath(), "room2_" & Guid.NewGuid().ToString("N"))
        System.IO.File.WriteAllText(file, NV_PROFILE_TEXT)

        ' XMLNetworkProfileBuilder reads the NetworkProfile layout, where each NV is an element
        ' named after the point.
        Dim profile As NetworkProfile = New XMLNetworkProfileBuilder(Types()).Build(file)

        Dim nvo As NetworkNV = DirectCast(profile.NVs(1), NetworkNV)
        ' nvoSupplyTemp has only SNVTType. The expected defaults are Output direction, not
        ' visible, not mandatory and export index 0.
        Assert.Equal(New Object() {"nvoSupplyTemp", eDirection.Output, False, False, CShort(0)}, _
                     New Object() {nvo.Name, nvo.Direction, nvo.IsVisible, nvo.IsMandatory, nvo.ExportIndex})
    End Sub

    ' A CP profile; the second CP has only its type.
    Private Const CP_PROFILE_TEXT As String = _
        "<NetworkProfile><Name>Room3</Name><Description>Room</Description><CPs>" & _
        "<nciSetpoint><Visible>True</Visible><SNVTType>105</SNVTType><Value>21.5</Value><Mandatory>True</Mandatory><SISD></SISD><ConnectionIndex>4</ConnectionIndex></nciSetpoint>" & _
        "<nciMaxFlow><SNVTType>15</SNVTType></nciMaxFlow>" & _
        "</CPs></NetworkProfile>"

    <Fact>
    Public Sub CPProfile_GivesACPWithoutElementsTheDefaults()
        Dim file As String = Path.Combine(Path.GetTempPath(), "room3_" & Guid.NewGuid().ToString("N"))
        System.IO.File.WriteAllText(file, CP_PROFILE_TEXT)

        Dim profile As NetworkProfile = New XMLNetworkProfileBuilder(Types()).Build(file)

        Dim cp As NetworkCP = DirectCast(profile.CPs(1), NetworkCP)
        ' nciMaxFlow has no Value element, so its value is expected invalid, with visible and
        ' mandatory off and export index 0.
        Assert.Equal(New Object() {"nciMaxFlow", True, False, False, CShort(0)}, _
                     New Object() {cp.Name, cp.Value.IsInvalid, cp.IsVisible, cp.IsMandatory, cp.ExportIndex})
    End Sub

    <Fact>
    Public Sub OldApdProfile_NumbersPointsAcrossNVsThenCPs_AndTakesCPValuesFromTheFile()
        ' The older Apd builder reads the FX15 profile shipped in Data/Profiles, and the profile's
        ' name FX15 comes from the file.
        Dim profile As NetworkProfile = New ApdNetworkProfileBuilder(Types()).Build(Path.Combine(DataFolder, "Profiles", "FX15.xml"))

        Assert.Equal("FX15", profile.Name)
        ' Point keys run on from the NVs to the CPs: P1 to P4 for the four NVs, then P5 and P6.
        ' Key numbers the CPs within their own list, so P6 is CP2.
        Assert.Equal(New String() {"P1", "P2", "P3", "P4"}, profile.NVs.Select(Function(i) i.PointKey).ToArray())
        Assert.Equal(New String() {"P5", "P6"}, profile.CPs.Select(Function(i) i.PointKey).ToArray())
        Assert.Equal("PFX15\CPS\CP2", profile.CPs(1).Key)
        Assert.Equal(New Short() {0, 1, 2, 3}, profile.NVs.Select(Function(i) i.ExportIndex).ToArray())
        Assert.Equal(New eDirection() {eDirection.Input, eDirection.Input, eDirection.Output, eDirection.Output}, _
                     profile.NVs.Select(Function(i) i.Direction).ToArray())
        ' The fourth NV is a structured type whose fields, value and state, are listed in that
        ' order.
        Assert.Equal(New String() {"value", "state"}, profile.NVs(3).Fields.Cast(Of IFieldItem)().Select(Function(f) f.Name).ToArray())
        ' The CP values come from the file, 21.5 and 120, unlike the XML builder's CP without a
        ' Value, which stays invalid.
        Assert.Equal(New Double() {21.5, 120}, profile.CPs.Select(Function(i) DirectCast(i.Value, INumericValue).ToNumeric()).ToArray())
        Assert.Equal("nciMaxFlow", profile.RetrieveItem("P6").Name)
    End Sub

End Class
