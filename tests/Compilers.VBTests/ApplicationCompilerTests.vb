Imports System.IO
Imports JALBERIO.Common
Imports JALBERIO.Common.Express
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.Profiles
Imports Xunit

''' <summary>
''' The sample application of Data/Samples, loaded as FX Builder Express loads it (017
''' Server.LoadApplication) and compiled to the hex of its controller tables.
''' </summary>
Public Class ApplicationCompilerTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    <Fact()> _
    Public Sub TheSampleApplicationCompilesToTheHexOfItsCPTables()
        DBConnections.CreateInstance(DataPath)
        Dim manager As New ApplicationManager(Path.Combine(DataPath, "Types"), Path.Combine(DataPath, "Devices"), Path.Combine(DataPath, "Objects"))
        Dim app As IExpressApplication = manager.LoadExpressApplication(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))
        Dim profile As DeviceProfile = CType(CType(app.DeviceApplications(0), DeviceApplication).Profile, DeviceProfile)

        ' As 017 CompileApplication does (no CompileCPs before it: the loader gave the CPs their export
        ' indexes), the network CPs hand their values to the device CPs.
        For Each cp As DeviceCP In profile.CPs
            cp.Value = CType(cp.Source, NetworkItem).Value
        Next
        ' The file's own CP Values section: Setpoint 21.00 (SNVT_temp_p, 0x0834), HvacMode 1.
        Assert.Equal("083401", ApplicationCompiler.SerializeTable(ApplicationCompiler.CompileCPValues(profile)))

        Dim setpoint As DeviceCP = CType(profile.CPs(0), DeviceCP)
        setpoint.Value = setpoint.Type.CreateValue("23.5")
        Assert.Equal("092E01", ApplicationCompiler.SerializeTable(ApplicationCompiler.CompileCPValues(profile)))

        ' Count 2, then per CP: length, factor, offset in the values table.
        Assert.Equal("0002" & "02000000" & "01000002", ApplicationCompiler.SerializeTable(ApplicationCompiler.CompileCPs(profile)))
    End Sub

End Class
