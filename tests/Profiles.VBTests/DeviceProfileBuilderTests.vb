Imports System.IO
Imports System.Xml
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' A device profile as the application loader builds it, and the step that turns an NV fed by a
''' network CP into a device CP.
''' </summary>
Public Class DeviceProfileBuilderTests

    ''' <summary>
    ''' The profile as the device builder reads it: points under InReferences and OutReferences,
    ''' each with SNVT, ExportIndex and Key. nvoOcc has no Type element, and the test expects it
    ''' among the NVs as an output next to nviTemp. The two CP points are split off into the CP list
    ''' whatever side they stand on.
    ''' </summary>
    Private Const PROFILE_TEXT As String = _
        "<O_Macro><I_AppObject><InReferences>" & _
        "<nviTemp><Type>NV</Type><SNVT>105</SNVT><ExportIndex>0</ExportIndex><Key>D1\RIN1</Key></nviTemp>" & _
        "<nciSetpoint IsDisplayable=""1""><Type>CP</Type><SNVT>105</SNVT><Value>22.5</Value><ExportIndex>1</ExportIndex><Key>D1\RIN2</Key></nciSetpoint>" & _
        "</InReferences><OutReferences>" & _
        "<nvoOcc><SNVT>109</SNVT><ExportIndex>2</ExportIndex><Key>D1\ROU1</Key></nvoOcc>" & _
        "<nciFlow><Type>CP</Type><SNVT>15</SNVT><Value>40</Value><ExportIndex>3</ExportIndex><Key>D1\RIN3</Key></nciFlow>" & _
        "</OutReferences></I_AppObject></O_Macro>"

    <Fact>
    Public Sub ApxProfile_StartsNVsInvalid_AndAClonedNVTakesItsPlaceAmongTheCPs()
        Dim dataFolder As String = Path.Combine(Path.GetDirectoryName(GetType(DeviceProfileBuilderTests).Assembly.Location), "Data")
        Dim doc As New XmlDocument()
        doc.LoadXml(PROFILE_TEXT)

        ' Build takes the O_Macro element itself. The SNVT numbers, such as 105, are resolved
        ' through the type table loaded from Data/Types/SNVTs.xml beside the test assembly.
        Dim profile As DeviceProfile = New ApxDeviceProfileBuilder(TypeBuilderEx.GetInstance(Path.Combine(dataFolder, "Types", "SNVTs.xml"))).Build(doc.DocumentElement)

        Assert.Equal(New String() {"nviTemp", "nvoOcc"}, profile.NVs.Select(Function(i) i.Name).ToArray())
        Assert.Equal(New eDirection() {eDirection.Input, eDirection.Output}, profile.NVs.Select(Function(i) i.Direction).ToArray())
        Assert.True(profile.NVs.All(Function(i) i.Value.IsInvalid))
        Dim setpoint As DeviceCP = DirectCast(profile.CPs(0), DeviceCP)
        ' nciSetpoint is the first CP. Its key, its export index 1 read as a Short, its value 22.5
        ' and its IsDisplayable="1" attribute are expected as UI-visible.
        Assert.Equal(New Object() {"D1\RIN2", CShort(1), 22.5, True}, _
                     New Object() {setpoint.Key, setpoint.ExportIndex, DirectCast(setpoint.Value, INumericValue).ToNumeric(), setpoint.IsUIVisible})

        ' The NV at position 0 becomes a CP; CPs are numbered again by position.
        Dim clone As DeviceCP = DeviceProfileBuilder.CloneDeviceItem(DirectCast(profile.NVs(0), DeviceNV))
        ' AddItem alone leaves the CP indexes as they were. UpdateIndexes renumbers them 0, 1, 2
        ' by position, and the clone comes first.
        profile.AddItem(clone)
        DeviceProfileBuilder.UpdateIndexes(profile)

        Assert.Equal(New String() {"nviTemp", "nciSetpoint", "nciFlow"}, profile.CPs.Select(Function(i) i.Name).ToArray())
        Assert.Equal(New Integer() {0, 1, 2}, profile.CPs.Select(Function(i) i.Index).ToArray())
        ' The clone carries no key and position index 0, and it keeps the NV's type 105.
        Assert.Equal(New Object() {"", 0, 105}, New Object() {clone.Key, clone.PositionIndex, clone.Type.NumericID})
    End Sub

End Class
