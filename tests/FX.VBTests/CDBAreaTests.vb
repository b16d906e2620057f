Imports System.IO
Imports JALBERIO.FX
Imports Xunit

Public Class CDBAreaTests

    ''' <summary>
    ''' A slave application image: 20-byte header, seven 2-byte pointers (objects, NVs, CPs, N2, LON,
    ''' CP values, extended block), the tables they locate (one object entry: size, ID, reference), then an extended block of a 6-byte header
    ''' and one paragraph (2-byte checksum, 4-byte length, data).
    ''' </summary>
    Friend Shared Function SlaveImage() As Byte()
        Dim img As New List(Of Byte)
        For i As Integer = 0 To 19
            img.Add(CByte(&H10 + i))
        Next
        img.AddRange(New Byte() {0, 34, 0, 42, 0, 50, 0, 0, 0, 0, 0, 60, 0, 64})
        img.AddRange(New Byte() {0, 8, 1, 1, 4, &H12, &H34, &H56})
        img.AddRange(New Byte() {0, 1, 1, 2, 3, 4, 5, 6})
        img.AddRange(New Byte() {0, 2, 7, 8, 9, 10, 11, 12, 13, 14})
        img.AddRange(New Byte() {&HC1, &HC2, &HC3, &HC4})
        img.AddRange(New Byte() {&HE0, &HE1, &HE2, &HE3, &HE4, &HE5})
        img.AddRange(New Byte() {&H55, &H66, 0, 0, 0, 8, &HD1, &HD2, &HD3, &HD4})
        Return img.ToArray()
    End Function

    <Fact>
    Public Sub SlaveAreaSplitsTheImageIntoItsTablesAndRebuildsIt()
        Dim image As Byte() = SlaveImage()

        Dim areas As CDBAreas = New ApplicationDecompiler().LoadAreas(image, JALBERIO.Common.Types.eCDBApplicationFormat.Standalone)

        Dim slave As SlaveArea = CType(areas(0), SlaveArea)
        Assert.Equal(New Byte() {0, 1, 1, 2, 3, 4, 5, 6}, slave.ControlLogic.Tables(eCDBApplicationTable.NVsTable).Area)
        Assert.Equal(New Byte() {&HC1, &HC2, &HC3, &HC4}, slave.ControlLogic.Tables(eCDBApplicationTable.CPsValuesTable).Area)
        Assert.Equal(1, slave.ExtendedBlock.CDBAreas.Count)
        Assert.Equal(image, slave.Area)
    End Sub

    ''' <summary>
    ''' A distributed image: the header area (24-byte header whose byte 21 counts the 10-byte
    ''' descriptors, 16-byte pointer table, 32-byte device address table, descriptors), then the areas
    ''' the descriptors place. Only application areas (id 32) become slave areas.
    ''' </summary>
    ''' <summary>
    ''' The control logic image is rebuilt at the new table's length, e.g. when the CP values are compiled
    ''' again with more values than were loaded.
    ''' </summary>
    <Fact>
    Public Sub ReplacingATableWithALongerOneRebuildsTheControlLogicAtTheNewLength()
        Dim image As Byte() = SlaveImage()
        Dim slave As SlaveArea = CType(New ApplicationDecompiler().LoadAreas(image, JALBERIO.Common.Types.eCDBApplicationFormat.Standalone)(0), SlaveArea)
        Dim values As Byte() = {1, 2, 3, 4, 5, 6}

        slave.ControlLogic.ReplaceTable(New CDBCpValueTable(values, -1, "", eCDBApplicationTable.CPsValuesTable))

        Assert.Equal(image.Take(60).Concat(values).ToArray(), slave.ControlLogic.Area)
    End Sub

    <Fact>
    Public Sub DistributedImageGivesTheHeaderAndOneSlavePerApplicationDescriptor()
        Dim slaveBytes As Byte() = SlaveImage()
        Dim img As New List(Of Byte)(New Byte(71) {})
        img(21) = 2
        img.AddRange(New Byte() {32, 0, 0, 0, 0, 92, 0, 0, 0, CByte(slaveBytes.Length)})
        img.AddRange(New Byte() {48, 0, 0, 0, 0, 92, 0, 0, 0, 4})
        img.AddRange(slaveBytes)

        Dim areas As CDBAreas = New ApplicationDecompiler().LoadAreas(img.ToArray(), JALBERIO.Common.Types.eCDBApplicationFormat.Distributed)

        Assert.Equal(2, areas.Count)
        Assert.IsType(Of HeaderArea)(areas(0))
        Assert.Equal(20, areas(0).Tables(eCDBApplicationTable.DescriptorsTable).Area.Length)
        Assert.Equal(slaveBytes, areas(1).Area)
    End Sub

    <Fact>
    Public Sub DistributedDescriptorBeyondTheImageIsRejected()
        Dim img As New List(Of Byte)(New Byte(71) {})
        img(21) = 1
        img.AddRange(New Byte() {32, 0, 0, 0, 0, 82, 0, 0, 0, 200})

        Assert.Throws(Of ArgumentException)(Function() New ApplicationDecompiler().LoadAreas(img.ToArray(), JALBERIO.Common.Types.eCDBApplicationFormat.Distributed))
    End Sub

    ''' <summary>
    ''' The single-application log is written beside the export file, with "_Simul.txt" for its
    ''' extension, and labels the header fields and pointers it reads from the hex export.
    ''' </summary>
    <Fact>
    Public Sub ExportLoggerWritesTheStandaloneApplicationLog()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "FXVBTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim control As Byte() = CType(New ApplicationDecompiler().LoadAreas(SlaveImage(), JALBERIO.Common.Types.eCDBApplicationFormat.Standalone)(0), SlaveArea).ControlLogic.Area

            ExportLogger.CreateStandAloneApplLogger(ExportManager.ByteToHex(control), Path.Combine(dir, "app.cdb"))

            Dim log As String = File.ReadAllText(Path.Combine(dir, "app_Simul.txt"))
            Assert.StartsWith("SINGLE APPLICATION EXPORT", log)
            Assert.Contains("CHECKSUM (2) : 1011", log)
            Assert.Contains("NV DEF. TABLE (2) : 002A", log)
            Assert.Contains("OBJECT_ID : 1234", log)
            Assert.Contains("NUMBER OF NV (1) : 01", log)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' In the whole slave image a table follows the CP values (the seventh pointer): the CP values,
    ''' one byte an entry, end where it starts, and the tables before them keep their places.
    ''' </summary>
    <Fact>
    Public Sub ExportLoggerCutsTheCPValuesAtTheTableAfterThem()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "FXVBTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            ExportLogger.CreateStandAloneApplLogger(ExportManager.ByteToHex(SlaveImage()), Path.Combine(dir, "app.cdb"))

            Dim log As String = File.ReadAllText(Path.Combine(dir, "app_Simul.txt"))
            Assert.Contains("CP 4:C4", log)
            Assert.DoesNotContain("CP 5:", log)
            Assert.Contains("NUMBER OF NV (1) : 01", log)
            Assert.Contains("OBJECT_ID : 1234", log)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
