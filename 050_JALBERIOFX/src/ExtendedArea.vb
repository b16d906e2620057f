Namespace JALBERIO.FX
Public Class ExtendedArea
    Inherits CDBArea

    ''' <summary>
    ''' Length of the leading extended header, which pSplitArea stores as the first table.
    ''' </summary>
    Private Const EXTENDED_HEADER As Byte = 6

    ''' <summary>
    ''' Each paragraph starts with this many checksum bytes, followed by the size field.
    ''' </summary>
    Protected Friend Const PARAGRAPH_CHECKSUM As Byte = 2
    ''' <summary>
    ''' Width of the paragraph size field. Its value counts the paragraph's bytes that come after
    ''' the checksum, including the size field itself.
    ''' </summary>
    Protected Friend Const PARAGRAPH_SIZE As Byte = 4
    Protected Friend Const NUMBER_OF_DESCRIPTORS As Byte = 1
    Protected Friend Const DESCRIPTORS_TYPE As Byte = 1
    ''' <summary>
    ''' Length of one descriptor record. GlobalArea and GlobalDescriptorsArea step through
    ''' descriptors by this amount.
    ''' </summary>
    Protected Friend Const DESCRIPTOR As Byte = 10


    ''' <summary>
    ''' Last index of the buffer that Area builds. It is seeded from the input length, because
    ''' pSplitArea adds its tables and paragraphs without changing it.
    ''' </summary>
    Private miAreaLength As Integer

    Public Sub New(ByVal fwCode As Int16, ByVal description As String)
        ' An empty array gives a bound of -1 and makes pSplitArea return at once.
        Me.New(New Byte() {}, fwCode, description)
    End Sub

    Public Sub New(ByVal area() As Byte, ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)

        moTables = New CDBTables
        ' Set before pSplitArea runs, so the bound already covers the header table and every
        ' paragraph split out of the input.
        miAreaLength = area.GetLength(0) - 1
        pSplitArea(area)
    End Sub

    Public Sub AddTable(ByVal table As CDBTable)
        moTables.Add(table)

        miAreaLength += table.Area.GetLength(0)
    End Sub

    Public Overrides ReadOnly Property Area() As Byte()
        Get
            Dim aArea(miAreaLength) As Byte
            Dim iCurrent As Integer

            'Loop through the areas in the table
            For Each oTable As CDBTable In moTables
                Array.Copy(oTable.Area, 0, aArea, iCurrent, oTable.Area.GetLength(0))
                iCurrent += oTable.Area.GetLength(0)
            Next oTable

            'Loop through other areas
            If miAreaLength > iCurrent Then
                For Each oCDBArea As CDBArea In CDBAreas
                    Array.Copy(oCDBArea.Area, 0, aArea, iCurrent, oCDBArea.Area.GetLength(0))
                    iCurrent += oCDBArea.Area.GetLength(0)
                Next
            End If

            Return aArea
        End Get
    End Property

    Private Sub pSplitArea(ByVal area() As Byte)
        Dim aHeader(EXTENDED_HEADER - 1) As Byte
        Dim aNumberOfParagraphs(PARAGRAPH_SIZE - 1) As Byte
        Dim iFrom As Integer
        Dim iTo As Integer
        Dim lNumberOfParagraphs As Long
        Dim aArea() As Byte

        ' Without this check, the header copy would fail on an empty input.
        If area.Length = 0 Then Exit Sub
        'Add extended CDBTable
        moTables.Add(CreateCDBTable(area, iFrom, EXTENDED_HEADER, eCDBApplicationTable.ExtendedHeader))
        iFrom += EXTENDED_HEADER

        'First check if a paragraph needs to be added
        If area.Length > iFrom Then
            Do
                'In case of a global descriptor, there is no paragraph
                iTo = iFrom + PARAGRAPH_CHECKSUM
                ' Stops when fewer bytes remain than the checksum plus the size field need.
                If iTo + PARAGRAPH_SIZE > area.Length Then Exit Do
                Array.Copy(area, iTo, aNumberOfParagraphs, 0, PARAGRAPH_SIZE)
                lNumberOfParagraphs = ExportManager.BytesToInt64(aNumberOfParagraphs)
                ' A negative size, or one that runs past the end of the input, ends parsing.
                ' Because the size is never negative here, each pass advances by at least 2 bytes,
                ' so the loop always terminates.
                If lNumberOfParagraphs < 0 OrElse lNumberOfParagraphs + PARAGRAPH_CHECKSUM > area.Length - iFrom Then Exit Do
                ReDim aArea(CInt(lNumberOfParagraphs) + PARAGRAPH_CHECKSUM - 1)
                ' For example, at offset 6 a size value of 10 copies 12 bytes (6 to 17) into a new
                ' paragraph area, and the offset moves to 18.
                Array.Copy(area, iFrom, aArea, 0, lNumberOfParagraphs + PARAGRAPH_CHECKSUM)
                ' Each paragraph is kept as its own CDBArea with code -1 and an empty description,
                ' not as a table.
                CDBAreas.Add(New CDBArea(aArea, -1, ""))
                iFrom += CInt(lNumberOfParagraphs) + PARAGRAPH_CHECKSUM
            Loop Until iFrom = area.Length
        End If
    End Sub

End Class
End Namespace
