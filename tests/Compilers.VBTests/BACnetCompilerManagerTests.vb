Imports System.IO
Imports JALBERIO.BACnet.Core
Imports JALBERIO.Common
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.UoM
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.Compilers.BACnet.Interfaces
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.Profiles.BACnet.Interfaces
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' A BACnet profile compiled as the BACnet plug-in compiles it (086 PlugInServer.Compile): the compiling
''' info that BACnetCompilerManager builds from the profile's objects.
''' </summary>
Public Class BACnetCompilerManagerTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    ''' <summary>
    ''' A schedule on a calendar whose instance is above 65535 (the identifier holds 22 bits): the link
    ''' keeps the calendar's whole instance.
    ''' </summary>
    <Fact()> _
    Public Sub AScheduleLinkedToACalendarAboveInstance65535KeepsItsWholeInstance()
        Dim db As DBConnections = DBConnections.CreateInstance(DataPath)
        Dim manager As IBACnetProfileManager = New BACnetProfileManager()
        Dim profile As IBACnetProfile = manager.Create(eMeasureSystem.SI)
        Dim calendar As IFXBACnetObject = profile.AddObject(manager.CreateObject(eBACnetObjectTypes.Calendar))
        calendar.GetPropertyById(eBACnetPropertyIdentifier.ObjectIdentifier).Value.Value = "70000"
        Dim schedule As IFXBACnetObject = profile.AddObject(manager.CreateObject(eBACnetObjectTypes.Schedule))
        CType(schedule.GetPropertyById(eBACnetPropertyIdentifier.HolidayCalendar), IFXBACnetObjectProperty).BACnetObject = calendar

        Dim info As IBACnetCompilerInfo = New BACnetCompilerManager().BuildCompilingInfo(profile, New CompileDictionary(CType(Nothing, System.Xml.XmlNode)), TypeBuilderEx.GetInstance(db.SNVTFile))

        Dim table As System.Text.StringBuilder = Nothing
        Call New JALBERIO.FX.Compilers.BACnet.BACnetCompiler().Compile(info, False, table)

        ' The calendar's identifier (type 6 in the top 10 bits, instance 70000 = 11170 below) in its own header
        ' and in the schedule's link.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(table.ToString(), "01811170").Count)
    End Sub

End Class
