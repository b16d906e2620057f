' Builds N2 descriptor tables: a short header of region lengths followed by one four-byte record
' for each point slot. There are two forms, a standard form with a three-byte header and an
' extended form with an eight-byte header. Each builder makes two passes over the same regions.
' The first pass sizes the header and the total. The second sorts each region's points by object
' number and writes their records in the same region order. A region's length is one past its
' highest on-network object number, so gaps become slots filled with zero records. Each record
' packs a permanence flag, the type length and the root export index, then the item offset and an
' N2 factor looked up through the type builder.
Imports JALBERIO.Common.Network.N2
Imports JALBERIO.Common.Network.LON
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Profiles.N2
Imports JALBERIO.FX.Profiles.LON
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Compilers
Imports JALBERIO.BACnet.Core
Imports JALBERIO.FX.Objects.Iom
Imports JALBERIO.FX.Objects.Gateway


Namespace JALBERIO.FX.Compilers
''' <summary>
''' N2 compiler in FX2000
''' </summary> 
''' <remarks></remarks>
Public Class N2Compiler
    ''' <summary>
    ''' Name handed to CDBApplicationTable by both layouts.
    ''' </summary>
    Private Const N2_TABLE As String = "N2 Descriptor Table"
    Private Const DIM_TYPE As Integer = 1
    Private Const DIM_EXPORTINDEX As Integer = 1
    Private Const DIM_OFFSET As Integer = 1
    Private Const DIM_FACTOR As Integer = 1
    ''' <summary>
    ''' Each point record is four bytes: flags plus bits 8-11 of the export index, the export index
    ''' low byte, the offset, and the factor.
    ''' </summary>
    Private Const DIM_POINT As Integer = DIM_TYPE + DIM_EXPORTINDEX + DIM_OFFSET + DIM_FACTOR
    ''' <summary>
    ''' These equal the header sizes that the standard (3) and extended (8) builders write as
    ''' literals.
    ''' </summary>
    Private Const DIM_REGION As Integer = 3
    Private Const DIM_REGION_EXT As Integer = 8
    'DESCRIPTION: Private variables
    'DATE       : 4/6/2010
    '---------------------------------------------------
    Private msDeviceName As String
    Private msDBDirectory As String
    Private msFirmware As String


    ''' <summary>
    ''' The device name and database directory are used for each point to find the type tables that
    ''' supply N2 factors.
    ''' </summary>
    Public Sub New(ByVal deviceName As String, ByVal firmware As String, ByVal dbDirectory As String)
        MyBase.New()
        msDeviceName = deviceName
        msDBDirectory = dbDirectory
        msFirmware = firmware
    End Sub

    '*****************************************************************************************
    '**** N2HIST2EXT Compiles extended table with regions but tipically used in FT1 devices ****
    '*****************************************************************************************
    'DESCRIPTION: CompileN2Table
    '             Compiles the table information in a byte array
    'DATE       : 16/6/2010
    '---------------------------------------------------
    Public Function CompileN2TableExtended(ByVal oProfile As IN2FXProfile, ByVal bOptimized As Boolean) As CDBApplicationTable
        ' With bOptimized, only Region_1 and Region_2 get lengths and records; every other region
        ' adds a zero header byte and no records. Without it, every region from N2Types.MinValue
        ' to MaxValue is counted.
        Dim aTable(), aRegion() As Byte
        Dim aWord(), aTableHead() As Byte
        Dim i As Integer
        Dim nTypeDefinition As N2Types
        Dim nRegionLen As Integer
        Dim nTotPoint As Integer
        Dim nLoop As Integer
        Dim nPoint As Integer
        Dim oPoint As N2Point
        Dim oRegion As IN2Region
        Dim aPoints() As IN2Point = Nothing

        ' Extended layout: byte 0 is always zero and each region (1 to 7) adds one
        ' length byte after it, inside an eight-byte header that the point records follow.
        nRegionLen = 0
        ' aTableHead is a one-byte buffer through which each length is copied into aWord; a region
        ' length above 255 makes the assignment throw.
        ReDim aTableHead(0)
        ' aWord holds the zero byte plus seven lengths, so the N2Types range may span at most
        ' seven values or CopyTo throws.
        ReDim aWord(7)
        aWord(0) = 0
        nLoop = 1
        If Not oProfile Is Nothing Then
            For nTypeDefinition = N2Types.MinValue To N2Types.MaxValue
                nRegionLen = 0
                If bOptimized Then
                    If nTypeDefinition = N2Types.Region_2 Or nTypeDefinition = N2Types.Region_1 Then
                        oRegion = New N2Region(nTypeDefinition)
                        ' The region is looked up by the Name of a temporary N2Region built from
                        ' the type, so the profile must key its regions by that name; a missing
                        ' region leaves its length at 0.
                        oRegion = CType(oProfile, IN2Profile).GetN2Region(oRegion.Name)
                        If oRegion IsNot Nothing Then
                            nRegionLen = pCalculatePointIntoRegion(oRegion)
                        End If
                    End If
                Else
                    oRegion = New N2Region(nTypeDefinition)
                    oRegion = CType(oProfile, IN2Profile).GetN2Region(oRegion.Name)
                    If oRegion IsNot Nothing Then
                        nRegionLen = pCalculatePointIntoRegion(oRegion)
                    End If
                End If
                nTotPoint = nTotPoint + nRegionLen
                aTableHead(0) = nRegionLen
                aTableHead.CopyTo(aWord, nLoop)
                nLoop = nLoop + 1
            Next

            ' Example: lengths 3 and 2 give 8 + 5 * 4 = 28 bytes.
            i = 8 + nTotPoint * DIM_POINT

            ReDim aTable(i - 1)
            aWord.CopyTo(aTable, 0)
            ' The second pass reuses nLoop, which after the header loop sits just past the last
            ' length byte; records start at offset 8 only when the enum spans seven values. This
            ' pass must apply the same region filter as the first, or the records would not match
            ' the header lengths and size.
            For nTypeDefinition = N2Types.MinValue To N2Types.MaxValue
                If bOptimized Then
                    If nTypeDefinition = N2Types.Region_2 Or nTypeDefinition = N2Types.Region_1 Then
                        oRegion = New N2Region(nTypeDefinition)
                        oRegion = CType(oProfile, IN2Profile).GetN2Region(oRegion.Name)
                        If oRegion IsNot Nothing Then
                            nRegionLen = pCalculatePointIntoRegion(oRegion)
                            If nRegionLen > 0 Then
                                ' aPoints is indexed by object number. A gap, such as object 1 in
                                ' a region holding 0 and 2, stays Nothing, and pCompileN2Point
                                ' writes four zero bytes for it.
                                pSortArray(oRegion, aPoints)
                                For nPoint = 0 To aPoints.Length - 1
                                    oPoint = CType(aPoints(nPoint), N2Point)
                                    aRegion = pCompileN2Point(oPoint, DIM_POINT)
                                    aRegion.CopyTo(aTable, nLoop)
                                    nLoop = nLoop + DIM_POINT
                                Next
                            End If
                        End If
                    End If
                Else
                    oRegion = New N2Region(nTypeDefinition)
                    oRegion = CType(oProfile, IN2Profile).GetN2Region(oRegion.Name)
                    If oRegion IsNot Nothing Then
                        nRegionLen = pCalculatePointIntoRegion(oRegion)
                        If nRegionLen > 0 Then
                            pSortArray(oRegion, aPoints)
                            For nPoint = 0 To aPoints.Length - 1
                                oPoint = CType(aPoints(nPoint), N2Point)
                                aRegion = pCompileN2Point(oPoint, DIM_POINT)
                                aRegion.CopyTo(aTable, nLoop)
                                nLoop = nLoop + DIM_POINT
                            Next
                        End If
                    End If
                End If
            Next
        Else
            ' With no profile the header stays all zero and the table is just those eight bytes.
            For nTypeDefinition = N2Types.Region_2 To N2Types.Region_6
                nRegionLen = 0
                aTableHead(0) = nRegionLen
                aTableHead.CopyTo(aWord, nLoop)
                nLoop = nLoop + 1
            Next
            ReDim aTable(7)
            aWord.CopyTo(aTable, 0)
        End If
        'DESCRIPTION: Return the CDBApplicationTable object
        Return New CDBApplicationTable(aTable, eProfileType.NONE, N2_TABLE, eCDBApplicationTable.N2CrossTable)
    End Function


    '**************************************************************************************************
    '**** Compiles standard table with regions but tipically used in FT1 devices **************************
    '**************************************************************************************************
    'DESCRIPTION: CompileN2Table
    '             Compiles the table information in a byte array
    'DATE       : 1/6/2009
    '---------------------------------------------------
    Public Function CompileN2TableStandard(ByVal oProfile As IN2FXProfile) As CDBApplicationTable
        ' Reads exactly three regions, Region_6 down to Region_4. Header byte 0 is Region_6's
        ' length, and the records follow in the same descending order.
        Dim aTable(), aRegion() As Byte
        Dim aWord(), aTableHead() As Byte
        Dim i As Integer
        Dim nTypeDefinition As N2Types
        Dim nRegionLen As Integer
        Dim nTotPoint As Integer = 0
        Dim nLoop As Integer = 0
        Dim nPoint As Integer
        Dim oPoint As N2Point
        Dim oRegion As IN2Region
        Dim aPoints(0) As IN2Point

        nRegionLen = 0
        ReDim aTableHead(0)
        ReDim aWord(2)
        If Not oProfile Is Nothing Then
            For nTypeDefinition = N2Types.Region_6 To N2Types.Region_4 Step -1
                oRegion = New N2Region(nTypeDefinition)
                oRegion = CType(oProfile, IN2Profile).GetN2Region(oRegion.Name)
                ' A missing region writes length 0 and adds nothing to the total.
                If oRegion IsNot Nothing Then
                    nRegionLen = pCalculatePointIntoRegion(oRegion)
                    nTotPoint = nTotPoint + nRegionLen
                Else
                    nRegionLen = 0
                End If
                aTableHead(0) = nRegionLen
                aTableHead.CopyTo(aWord, nLoop)
                nLoop = nLoop + 1
            Next

            ' Example: lengths 2, 0 and 1 give 3 + 3 * 4 = 15 bytes, with records starting at
            ' offset 3, where nLoop ended.
            i = 3 + nTotPoint * DIM_POINT

            ReDim aTable(i - 1)
            aWord.CopyTo(aTable, 0)
            For nTypeDefinition = N2Types.Region_6 To N2Types.Region_4 Step -1
                oRegion = New N2Region(nTypeDefinition)
                oRegion = CType(oProfile, IN2Profile).GetN2Region(oRegion.Name)
                If oRegion IsNot Nothing Then
                    nRegionLen = pCalculatePointIntoRegion(oRegion)
                    If nRegionLen > 0 Then
                        pSortArray(oRegion, aPoints)

                        For nPoint = 0 To aPoints.Length - 1
                            oPoint = CType(aPoints(nPoint), N2Point)
                            aRegion = pCompileN2Point(oPoint, DIM_POINT)
                            aRegion.CopyTo(aTable, nLoop)
                            nLoop = nLoop + DIM_POINT
                        Next
                    End If
                End If
            Next
        Else
            ' Without a profile the table is three zero length bytes.
            For nTypeDefinition = N2Types.Region_6 To N2Types.Region_4 Step -1
                nRegionLen = 0
                aTableHead(0) = nRegionLen
                aTableHead.CopyTo(aWord, nLoop)
                nLoop = nLoop + 1
            Next
            ReDim aTable(2)
            aWord.CopyTo(aTable, 0)
        End If

        'DESCRIPTION: Return the CDBApplicationTable object
        Return New CDBApplicationTable(aTable, eProfileType.NONE, N2_TABLE, eCDBApplicationTable.N2CrossTable)
    End Function
    'DESCRIPTION: CompileN2Point
    '             Compiles the item information in a byte array
    'DATE       : 18/6/2010
    '---------------------------------------------------
    Private Function pCompileN2Point(ByVal oPoint As IN2Point, ByVal nDim As Integer) As Byte()
        ' nDim sets the record size, but only the first four bytes are filled, so callers pass
        ' DIM_POINT.
        Dim aTable(nDim - 1) As Byte

        Dim nType, nSlot, nOffset, nFactor As Byte
        Dim oNetItem, oNetItemRoot As NetworkItem
        Dim nBreakExpIndex As Short
        Dim oDBConnections As DBConnections

        ' A Nothing slot, left by a gap in pSortArray, yields an all-zero record.
        If oPoint Is Nothing Then
            nSlot = 0
            nBreakExpIndex = 0
            nOffset = 0
            nFactor = 0
        Else
            ' A new connection set and type-builder setup are made for every point; the factor
            ' lookup depends on the SNVT file and on the tables named after the device.
            oDBConnections = New DBConnections(msDBDirectory)
            Dim tb As JALBERIO.FX.Types.TypeBuilderEx = JALBERIO.FX.Types.TypeBuilderEx.GetInstance(oDBConnections.SNVTFile)
            tb.SetNVOTablesPaths(oDBConnections.OEMTablePath, oDBConnections.MCTablePath)
            tb.SetNVOTableFileName(msDeviceName)
            oNetItem = CType(CType(oPoint, IPoint).Item, NetworkItem)
            ' The export index comes from the root of the item's structure, while the offset is
            ' the item's own position inside it, so a structure member carries its root's export
            ' index.
            oNetItemRoot = CType(CType(oNetItem, StructItem).RetrieveRoot, NetworkItem)

            ' Bit 7 flags a permanent item and bits 4-6 hold the type length, which must be 7 or
            ' less so the sum fits in a byte for CByte.
            nSlot = CByte(CByte(IIf(CType(oPoint, IPoint).Item.IsPermanent, 128, 0)) + 16 * oNetItem.Type.Length)
            nBreakExpIndex = oNetItemRoot.ExportIndex
            nOffset = CByte(CType(oNetItem, StructItem).Offset)
            nFactor = CType(tb.GetN2Factor(oNetItem.Type.ID), Byte)
        End If


        ' Whatever the names say, the first value is bits 8-11 of the export index and the second
        ' is its low byte, so the record carries a 12-bit index. Example: a permanent item with
        ' type length 2 and export index 01A5 gives bytes A1 and A5.
        Dim nExportIndexLO As Byte = CByte((nBreakExpIndex And &HF00) >> 8)
        Dim nExportIndexHI As Byte = CByte(nBreakExpIndex And &HFF)

        aTable(0) = nSlot Or nExportIndexLO
        aTable(1) = nExportIndexHI
        aTable(2) = nOffset
        aTable(3) = nFactor


        'DESCRIPTION: Return table in byte array
        Return aTable
    End Function

    'DESCRIPTION: CalculatePointIntoRegion
    '             Computes the length of a region
    'DATE       : 5/6/2009
    '---------------------------------------------------
    Private Function pCalculatePointIntoRegion(ByVal oRegion As IN2Region) As Integer
        ' Returns one past the highest object number among on-network points, not the number of
        ' such points: object numbers 0, 3 and 5 give 6. Points off the network are ignored, and a
        ' region with none returns 0.
        Dim nRegionLen As Integer = 0
        Dim oPoint As N2Point

        'DESCRIPTION: Scan points inside region
        '             nExpIndex field has to be used as object number 
        For Each oN2Point As IN2Point In oRegion.Points
            oPoint = CType(oN2Point, N2Point)
            If oPoint.OnTheNetwork And oPoint.ObjectNumber >= nRegionLen Then
                nRegionLen = oPoint.ObjectNumber + 1
            End If

        Next

        'DESCRIPTION: Returns the count of points in the region
        Return nRegionLen
    End Function
    'DESCRIPTION: SortArray
    '             Sorts the Dictionary tracked items in an array
    ' in order to pCompileN2Point function can be executed by ascending order 
    'DATE       : 4/6/2010
    '---------------------------------------------------
    Private Sub pSortArray(ByVal oRegion As IN2Region, ByRef oSortedRegion() As IN2Point)
        ' The array is sized by the same calculation, so every on-network object number fits.
        ' Slots with no point stay Nothing, and when two points share an object number the later
        ' one stays in the slot. Callers only call this for a length above zero.
        ReDim oSortedRegion(pCalculatePointIntoRegion(oRegion) - 1)

        For Each oN2Point As IN2Point In oRegion.Points
            If CType(oN2Point, N2Point).OnTheNetwork Then
                oSortedRegion(CInt(oN2Point.ObjectNumber)) = oN2Point
            End If

        Next
    End Sub
End Class
End Namespace
