Imports System.IO
Imports JALBERIO.Common
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Types
Imports Xunit

Public Class TypeBuilderExTests

    Private Shared Function Builder() As TypeBuilderEx
        Dim db As DBConnections = DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(GetType(TypeBuilderExTests).Assembly.Location), "Data"))
        Dim tb As TypeBuilderEx = TypeBuilderEx.GetInstance(db.SNVTFile)
        tb.SetNVOTablesPaths(db.OEMTablePath, db.MCTablePath)
        Return tb
    End Function

    <Fact>
    Public Sub BuildsAShippedTypeThroughTheSNVTFile()
        Dim tb As TypeBuilderEx = Builder()

        Dim temp As INumericType = CType(tb.Build("105"), INumericType)

        Assert.Equal("SNVT_temp_p", temp.Name)
        Assert.Equal(2S, tb.GetSize("105"))
        Assert.False(tb.IsStruct("105"))
    End Sub

    ''' <summary>
    ''' The NVO tables list, under each NVO type, the object types it can take and their factor; FX16D0x
    ''' reads the MC table and every other device the OEM table.
    ''' </summary>
    <Fact>
    Public Sub ReadsFactorsAndCompatibleNVOsFromTheDeviceTable()
        Dim tb As TypeBuilderEx = Builder()

        tb.SetNVOTableFileName("FX15")
        Assert.Equal(1, tb.GetFactor("105", "39"))
        Assert.Equal(2, tb.GetFactor("105", "8"))
        Assert.Equal(3, tb.GetN2Factor("SNVT_81"))
        Assert.Equal(255, tb.GetN2Factor("SNVT_8"))
        Assert.Equal("105", tb.BuildNVOCompatibleList("39").ToString())
        Assert.Equal("105", tb.BuildNVOCompatibleList("63").ToString())

        tb.SetNVOTableFileName("FX16D0x")
        Assert.Equal("", tb.BuildNVOCompatibleList("63").ToString())
    End Sub

    ''' <summary>
    ''' A device whose NVO table file is missing gets no factors, as before any table is loaded.
    ''' </summary>
    <Fact>
    Public Sub AMissingNVOTableGivesNoFactor()
        Dim tb As TypeBuilderEx = Builder()
        tb.SetNVOTablesPaths(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), Nothing)

        tb.SetNVOTableFileName("FX15")

        Assert.Equal(0, tb.GetFactor("105", "39"))
    End Sub

End Class
