Namespace JALBERIO.FX
Public Class GlobalDescriptorsArea
    Inherits CDBArea

    ''' <summary>
    ''' The same 8-byte header as GlobalArea, carrying the descriptor count at offset 6.
    ''' </summary>
    Private Const HEADER As Byte = 8

    Private maArea() As Byte
    Private miAreaLength As Integer

    Public Sub New(ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)

        moTables = New CDBTables
        miAreaLength = -1
    End Sub

    Public Sub New(ByVal area() As Byte, ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)

        moTables = New CDBTables
        ' The bound is seeded from the full input length, because the tables that pSplitArea adds
        ' bypass AddTable.
        miAreaLength = area.GetLength(0) - 1
        pSplitArea(area)
    End Sub

    Public Sub AddTable(ByVal table As CDBTable)
        moTables.Add(table)

        miAreaLength += table.Area.GetLength(0)
    End Sub

    Public Overrides ReadOnly Property Area() As Byte()
        Get
            ' Area writes the header table and then each descriptor table, in the order pSplitArea
            ' parsed them.
            Dim aArea(miAreaLength) As Byte
            Dim iCurrent As Integer

            'Loop through the areas
            For Each oTable As CDBTable In moTables
                Array.Copy(oTable.Area, 0, aArea, iCurrent, oTable.Area.GetLength(0))
                iCurrent += oTable.Area.GetLength(0)
            Next oTable

            Return aArea
        End Get
    End Property

    Private Sub pSplitArea(ByVal area() As Byte)
        Dim iCurrent As Integer
        Dim aGlobalDescriptorHeader(HEADER - 1) As Byte
        Dim aGlobalDescriptor(ExtendedArea.DESCRIPTOR - 1) As Byte
        Dim aNumberOfDescriptors(ExtendedArea.NUMBER_OF_DESCRIPTORS - 1) As Byte
        Dim iNumberOfDescriptors As Integer
        ' Starts 6 bytes in, past the 2 checksum bytes and the 4 size bytes.
        Dim iFromIndex As Integer = ExtendedArea.PARAGRAPH_CHECKSUM + ExtendedArea.PARAGRAPH_SIZE

        'Add descriptor CDBTable header
        Array.Copy(area, iFromIndex, aNumberOfDescriptors, 0, ExtendedArea.NUMBER_OF_DESCRIPTORS)
        ' The count comes from a single byte. A count of zero leaves only the header table.
        iNumberOfDescriptors = ExportManager.BytesToInt32(aNumberOfDescriptors)
        moTables.Add(CreateCDBTable(area, iCurrent, HEADER, eCDBApplicationTable.DescriptorHeader))
        iCurrent += HEADER

        'Loop through descriptors
        For iIndex As Integer = 0 To iNumberOfDescriptors - 1
            'Add global descriptor CDBTable
            moTables.Add(CreateCDBTable(area, iCurrent, ExtendedArea.DESCRIPTOR, eCDBApplicationTable.GlobalDescriptor))
            ' Records follow the header back to back, so 3 descriptors cover bytes 8 to 37 and
            ' make a 38-byte area. Unlike GlobalArea, no data blocks are read from the
            ' descriptors.
            iCurrent += ExtendedArea.DESCRIPTOR
        Next
    End Sub

End Class
End Namespace
