Namespace JALBERIO.FX
Public Class GlobalArea
    Inherits CDBArea

    ''' <summary>
    ''' A 10-byte descriptor is laid out as this 1-byte id, a 1-byte descriptor size, a 4-byte area
    ''' size and a 4-byte area start offset.
    ''' </summary>
    Private Const AREA_ID As Byte = 1
    Private Const DESCRIPTOR_SIZE As Byte = 1
    Private Const AREA_SIZE As Byte = 4
    Private Const AREA_OFFSET As Byte = 4

    ''' <summary>
    ''' The global area opens with this 8-byte header. The descriptor count is the header's byte at
    ''' offset 6, just past the paragraph checksum and size fields.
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
        ' The bound comes from the input length. pSplitArea adds its tables straight to moTables,
        ' so their lengths are not counted twice.
        miAreaLength = area.GetLength(0) - 1
        pSplitArea(area)
    End Sub

    Public Sub AddTable(ByVal table As CDBTable)
        moTables.Add(table)

        miAreaLength += table.Area.GetLength(0)
    End Sub

    Public Sub AddTable(ByVal table As CDBTable, ByVal index As Integer)
        ' The index is handed to CDBTables.Add, and Area writes the tables in whatever order that
        ' collection keeps.
        moTables.Add(table, index)

        miAreaLength += table.Area.GetLength(0)
    End Sub

    Public Overrides ReadOnly Property Area() As Byte()
        Get
            ' Nothing here reads the constructor's input directly; the bytes are rebuilt purely by
            ' concatenating the tables.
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
        Dim iCurrent, iIndex As Integer
        Dim lAreaStartByte, lAreaSize As Long
        Dim aAreaStartByte(AREA_SIZE - 1) As Byte
        Dim aAreaSize(AREA_SIZE - 1) As Byte
        Dim iFromIndex As Integer = ExtendedArea.PARAGRAPH_CHECKSUM + ExtendedArea.PARAGRAPH_SIZE
        Dim aGlobalDescriptorHeader(HEADER - 1) As Byte
        Dim aGlobalDescriptor(ExtendedArea.DESCRIPTOR - 1) As Byte
        Dim aNumberOfDescriptors(ExtendedArea.NUMBER_OF_DESCRIPTORS - 1) As Byte
        Dim iNumberOfDescriptors As Integer

        ' Offset 6 is PARAGRAPH_CHECKSUM + PARAGRAPH_SIZE.
        Array.Copy(area, iFromIndex, aNumberOfDescriptors, 0, ExtendedArea.NUMBER_OF_DESCRIPTORS)
        ' A count of 0 skips both loops and leaves only the header table.
        iNumberOfDescriptors = ExportManager.BytesToInt32(aNumberOfDescriptors)
        'Add global area header
        moTables.Add(CreateCDBTable(area, iCurrent, HEADER, eCDBApplicationTable.DescriptorHeader))
        iCurrent = HEADER

        'Loop through the descriptors to get the descriptors
        For iIndex = 0 To iNumberOfDescriptors - 1
            'Add global descriptor
            moTables.Add(CreateCDBTable(area, iCurrent, ExtendedArea.DESCRIPTOR, eCDBApplicationTable.AreaDescriptor))
            ' Descriptors sit back to back after the header. With 2 descriptors, they span bytes 8
            ' to 17 and 18 to 27.
            iCurrent += ExtendedArea.DESCRIPTOR
        Next iIndex

        'Loop through the descriptors to get the area info
        iCurrent = HEADER
        ' A second pass re-reads each descriptor. As a result, all descriptor tables come before
        ' all data tables, both in moTables and in the bytes Area returns.
        For iIndex = 0 To iNumberOfDescriptors - 1
            'First the area size
            iFromIndex = iCurrent + AREA_ID + DESCRIPTOR_SIZE
            Array.Copy(area, iFromIndex, aAreaSize, 0, AREA_SIZE)
            lAreaSize = ExportManager.BytesToInt64(aAreaSize)
            'The area start byte
            iFromIndex += AREA_SIZE
            Array.Copy(area, iFromIndex, aAreaStartByte, 0, AREA_SIZE)
            ' The start offset is absolute within the input array, not relative to the descriptor.
            lAreaStartByte = ExportManager.BytesToInt64(aAreaStartByte)
            'Add area data
            moTables.Add(CreateCDBTable(area, lAreaStartByte, CInt(lAreaSize), eCDBApplicationTable.AreaTable))
            ' Because Area simply concatenates the tables, the rebuilt bytes match the input only
            ' when the data blocks follow the descriptors contiguously and in descriptor order.
            iCurrent += ExtendedArea.DESCRIPTOR
        Next iIndex
    End Sub

End Class
End Namespace
