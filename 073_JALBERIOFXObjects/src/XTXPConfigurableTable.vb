' Holds a fixed lookup grid of module combinations. Each cell is an XTXPConfigTabElement carrying
' a six-character parameter string, an ordered list of module names, one comma-separated I/O count
' string per module, and a counter count. The table constructor fills the grid once. Callers then
' locate a combination by passing its ordered name list to GetRow and GetCol, and fetch that cell
' with LoadTabElement. Element properties slice the parameter string into three two-character
' fields, while NumAIs, NumAOs, NumDIs and NumDOs parse whichever I/O string is handed to them.
' XPModules is a separate typed list of XPModule objects built on CollectionBase.
Namespace JALBERIO.FX.Objects
''' <summary>
''' The grid is written only in the constructor, but the elements hand out their name and I/O arrays
''' by reference, so the lookups rely on callers not changing those arrays.
''' </summary>
<Serializable()> Public Class XTXPConfigurationTable


    ''' <summary>
    ''' Upper bounds of 9 give indices 0 to 9, a 10 by 10 array. The constructor fills only indices
    ''' 0 to 8 in each dimension, so row 9 and column 9 stay Nothing.
    ''' </summary>
    Private aTab(9, 9) As XTXPConfigTabElement

    ''' <summary>
    ''' Cell (j, k) lists the leading module(s) of row j followed by the trailing module(s) of
    ''' column k. Column 0 adds nothing, columns 1 to 5 add one module each, and columns 6 to 8 add
    ''' two. So (0, 3) is XP102 followed by XP105, and (6, 6) holds four modules.
    ''' </summary>
    Public Sub New()
        ' Rows 0 to 5 start with a single module, so their column 0 cells use the one-module
        ' constructor.
        aTab(0, 0) = New XTXPConfigTabElement("0F0F08", "XP102", "6,2,0,0", 0)
        aTab(0, 1) = New XTXPConfigTabElement("FF0FF8", "XP102", "6,2,0,0", "XP103", "0,0,0,8", 0)
        aTab(0, 2) = New XTXPConfigTabElement("FF0FC8", "XP102", "6,2,0,0", "XP104", "0,0,4,4", 0)
        aTab(0, 3) = New XTXPConfigTabElement("FF0F08", "XP102", "6,2,0,0", "XP105", "0,0,8,0", 0)
        aTab(0, 4) = New XTXPConfigTabElement("3F0F38", "XP102", "6,2,0,0", "XP106", "0,0,0,4", 0)
        aTab(0, 5) = New XTXPConfigTabElement("3F0F38", "XP102", "6,2,0,0", "XP107", "0,0,0,4", 0)
        aTab(0, 6) = New XTXPConfigTabElement("FF0FF8", "XP102", "6,2,0,0", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(0, 7) = New XTXPConfigTabElement("FF0FF8", "XP102", "6,2,0,0", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(0, 8) = New XTXPConfigTabElement("FF0FF8", "XP102", "6,2,0,0", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)


        aTab(1, 0) = New XTXPConfigTabElement("0F000F", "XP103", "0,0,0,8", 0)
        aTab(1, 1) = New XTXPConfigTabElement("FF00FF", "XP103", "0,0,0,8", "XP103", "0,0,0,8", 0)
        aTab(1, 2) = New XTXPConfigTabElement("FF0FCF", "XP103", "0,0,0,8", "XP104", "0,0,4,4", 0)
        aTab(1, 3) = New XTXPConfigTabElement("FF000F", "XP103", "0,0,0,8", "XP105", "0,0,8,0", 0)
        aTab(1, 4) = New XTXPConfigTabElement("3F003F", "XP103", "0,0,0,8", "XP106", "0,0,0,4", 0)
        aTab(1, 5) = New XTXPConfigTabElement("3F003F", "XP103", "0,0,0,8", "XP107", "0,0,0,4", 0)
        aTab(1, 6) = New XTXPConfigTabElement("FF00FF", "XP103", "0,0,0,8", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(1, 7) = New XTXPConfigTabElement("FF00FF", "XP103", "0,0,0,8", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(1, 8) = New XTXPConfigTabElement("FF00FF", "XP103", "0,0,0,8", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)

        ' Rows 2 and 3 name their leading module with a trailing C and are the only rows with a
        ' nonzero counter count (4 and 8). A name list starting with plain XP104 or XP105
        ' therefore matches nothing in these rows.
        aTab(2, 0) = New XTXPConfigTabElement("0F000C", "XP104C", "0,0,4,4", 4)
        aTab(2, 1) = New XTXPConfigTabElement("FF00FC", "XP104C", "0,0,4,4", "XP103", "0,0,0,8", 4)
        aTab(2, 2) = New XTXPConfigTabElement("FF00CC", "XP104C", "0,0,4,4", "XP104", "0,0,4,4", 4)
        aTab(2, 3) = New XTXPConfigTabElement("FF000C", "XP104C", "0,0,4,4", "XP105", "0,0,8,0", 4)
        aTab(2, 4) = New XTXPConfigTabElement("3F003C", "XP104C", "0,0,4,4", "XP106", "0,0,0,4", 4)
        aTab(2, 5) = New XTXPConfigTabElement("3F003C", "XP104C", "0,0,4,4", "XP107", "0,0,0,4", 4)
        aTab(2, 6) = New XTXPConfigTabElement("FF00FC", "XP104C", "0,0,4,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 4)
        aTab(2, 7) = New XTXPConfigTabElement("FF00FC", "XP104C", "0,0,4,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 4)
        aTab(2, 8) = New XTXPConfigTabElement("FF00FC", "XP104C", "0,0,4,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 4)

        aTab(3, 0) = New XTXPConfigTabElement("0F0000", "XP105C", "0,0,8,0", 8)
        aTab(3, 1) = New XTXPConfigTabElement("FF00F0", "XP105C", "0,0,8,0", "XP103", "0,0,0,8", 8)
        aTab(3, 2) = New XTXPConfigTabElement("FF00C0", "XP105C", "0,0,8,0", "XP104", "0,0,4,4", 8)
        aTab(3, 3) = New XTXPConfigTabElement("FF0000", "XP105C", "0,0,8,0", "XP105", "0,0,8,0", 8)
        aTab(3, 4) = New XTXPConfigTabElement("3F0030", "XP105C", "0,0,8,0", "XP106", "0,0,0,4", 8)
        aTab(3, 5) = New XTXPConfigTabElement("3F0030", "XP105C", "0,0,8,0", "XP107", "0,0,0,4", 8)
        aTab(3, 6) = New XTXPConfigTabElement("FF00F0", "XP105C", "0,0,8,0", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 8)
        aTab(3, 7) = New XTXPConfigTabElement("FF00F0", "XP105C", "0,0,8,0", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 8)
        aTab(3, 8) = New XTXPConfigTabElement("FF00F0", "XP105C", "0,0,8,0", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 8)

        aTab(4, 0) = New XTXPConfigTabElement("030003", "XP106", "0,0,0,4", 0)
        aTab(4, 1) = New XTXPConfigTabElement("F300F3", "XP106", "0,0,0,4", "XP103", "0,0,0,8", 0)
        aTab(4, 2) = New XTXPConfigTabElement("F300C3", "XP106", "0,0,0,4", "XP104", "0,0,4,4", 0)
        aTab(4, 3) = New XTXPConfigTabElement("F30003", "XP106", "0,0,0,4", "XP105", "0,0,8,0", 0)
        aTab(4, 4) = New XTXPConfigTabElement("0F000F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(4, 5) = New XTXPConfigTabElement("0F000F", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(4, 6) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(4, 7) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(4, 8) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)


        aTab(5, 0) = New XTXPConfigTabElement("030003", "XP107", "0,0,0,4", 0)
        aTab(5, 1) = New XTXPConfigTabElement("F300F3", "XP107", "0,0,0,4", "XP103", "0,0,0,8", 0)
        aTab(5, 2) = New XTXPConfigTabElement("F300C3", "XP107", "0,0,0,4", "XP104", "0,0,4,4", 0)
        aTab(5, 3) = New XTXPConfigTabElement("F30003", "XP107", "0,0,0,4", "XP105", "0,0,8,0", 0)
        aTab(5, 4) = New XTXPConfigTabElement("0F000F", "XP107", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(5, 5) = New XTXPConfigTabElement("0F000F", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(5, 6) = New XTXPConfigTabElement("3F003F", "XP107", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(5, 7) = New XTXPConfigTabElement("3F003F", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(5, 8) = New XTXPConfigTabElement("3F003F", "XP107", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)


        ' Rows 6 to 8 start with two modules, so column 0 already has two names and columns 6 to 8
        ' need the four-module constructor.
        aTab(6, 0) = New XTXPConfigTabElement("0F000F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(6, 1) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP103", "0,0,0,8", 0)
        aTab(6, 2) = New XTXPConfigTabElement("FF00CF", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP104", "0,0,4,4", 0)
        aTab(6, 3) = New XTXPConfigTabElement("FF000F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP105", "0,0,8,0", 0)
        aTab(6, 4) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(6, 5) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(6, 6) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(6, 7) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(6, 8) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)

        aTab(7, 0) = New XTXPConfigTabElement("0F000F", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(7, 1) = New XTXPConfigTabElement("FF00FF", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP103", "0,0,0,8", 0)
        aTab(7, 2) = New XTXPConfigTabElement("FF00CF", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP104", "0,0,4,4", 0)
        aTab(7, 3) = New XTXPConfigTabElement("FF000F", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP105", "0,0,8,0", 0)
        aTab(7, 4) = New XTXPConfigTabElement("3F003F", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(7, 5) = New XTXPConfigTabElement("3F003F", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(7, 6) = New XTXPConfigTabElement("FF00FF", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(7, 7) = New XTXPConfigTabElement("000000", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(7, 8) = New XTXPConfigTabElement("000000", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)

        aTab(8, 0) = New XTXPConfigTabElement("0F000F", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(8, 1) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP103", "0,0,0,8", 0)
        aTab(8, 2) = New XTXPConfigTabElement("FF00CF", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP104", "0,0,4,4", 0)
        aTab(8, 3) = New XTXPConfigTabElement("FF000F", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP105", "0,0,8,0", 0)
        aTab(8, 4) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(8, 5) = New XTXPConfigTabElement("3F003F", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(8, 6) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP106", "0,0,0,4", "XP106", "0,0,0,4", 0)
        aTab(8, 7) = New XTXPConfigTabElement("000000", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", "XP107", "0,0,0,4", 0)
        aTab(8, 8) = New XTXPConfigTabElement("FF00FF", "XP106", "0,0,0,4", "XP107", "0,0,0,4", "XP106", "0,0,0,4", "XP107", "0,0,0,4", 0)
    End Sub

    ''' <summary>
    ''' Returns the number of populated rows and columns, not the array's length of 10. Iterating 0
    ''' To Dimension - 1 stays within filled cells.
    ''' </summary>
    Public ReadOnly Property Dimension() As Byte
        Get
            Return 9
        End Get
    End Property

    ''' <summary>
    ''' Indices 0 to 8 return a stored element and 9 returns Nothing. Anything above 9 throws
    ''' IndexOutOfRangeException; Byte parameters rule out negative values.
    ''' </summary>
    Public Function LoadTabElement(ByVal x As Byte, ByVal y As Byte) As XTXPConfigTabElement
        Return aTab(x, y)
    End Function


    ''' <summary>
    ''' Scans the grid row by row, left to right, and returns the row of the first cell whose name
    ''' list equals names position by position. Order matters: {"XP103","XP104"} finds (1, 2) and
    ''' returns 1, but {"XP104","XP103"} matches no cell.
    ''' </summary>
    Public Function GetRow(ByVal names As String()) As Byte
        Dim i As Int32
        Dim j As Int16
        Dim k As Int16
        Dim m As Byte
        Dim cnt As Int32 = 0

        For j = 0 To 8
            For k = 0 To 8
                ' Cells with a different number of modules are skipped without comparison, leaving
                ' cnt at 0.
                If names.Length = aTab(j, k).Names.Length Then
                    For i = 0 To names.Length - 1
                        If names(i) = aTab(j, k).Names(i) Then
                            cnt += 1
                        Else
                            ' Subtracting on a mismatch means cnt can reach names.Length only if
                            ' every position matches. With two names, one match and one mismatch
                            ' gives 1 - 1 = 0, not 2.
                            cnt -= 1
                        End If
                    Next
                End If
                ' An empty names array satisfies 0 = 0 at the first cell, so the method returns 0
                ' immediately. A Nothing array throws at the Length check above.
                If cnt = names.Length Then
                    m = j
                    ' The first match wins. {"XP106","XP106"} sits at both (4, 4) and (6, 0), and
                    ' the scan reaches (4, 4) first, so this returns 4.
                    Return m
                End If
                ' Reset before the next cell, because cnt may have been left nonzero by the
                ' comparison loop.
                cnt = 0
            Next
        Next
        ' If no cell matches, m still holds its default 0, the same value a match in row 0
        ' returns.
        Return m
    End Function

    ''' <summary>
    ''' Performs the same scan as GetRow but returns the column, so the same names passed to both
    ''' give one cell's coordinates. For {"XP106","XP106","XP106"}, both methods stop at (4, 6), so
    ''' GetRow gives 4 and GetCol gives 6, even though (6, 4) holds the same list.
    ''' </summary>
    Public Function GetCol(ByVal names As String()) As Byte
        Dim i As Int32
        Dim j As Int16
        Dim k As Int16
        Dim m As Byte
        Dim cnt As Int32 = 0

        For j = 0 To 8
            For k = 0 To 8
                If names.Length = aTab(j, k).Names.Length Then
                    For i = 0 To names.Length - 1
                        If names(i) = aTab(j, k).Names(i) Then
                            cnt += 1
                        Else
                            cnt -= 1
                        End If
                    Next
                End If
                If cnt = names.Length Then
                    m = k
                    Return m
                End If
                cnt = 0
            Next
        Next
        Return m
    End Function


End Class

''' <summary>
''' One grid cell: ordered module names with matching I/O count strings, a six-character parameter
''' string, and a counter count.
''' </summary>
<Serializable()> Public Class XTXPConfigTabElement

    Private msParams As String


    Private msIOs As String
    Private shNumModules As Byte  'Number of modules required
    Private mbtNumCounters As Byte
    ''' <summary>
    ''' Parallel to aNames, so aIOs(i) is the I/O string of module aNames(i). Each string holds four
    ''' comma-separated counts read by NumAIs, NumAOs, NumDIs and NumDOs.
    ''' </summary>
    Private aIOs() As String
    Private aNames() As String

    ''' <summary>
    ''' Each constructor sizes aNames and aIOs to its module count and fills both in argument order.
    ''' ReDim with bound 0 creates a single slot.
    ''' </summary>
    Public Sub New(ByVal params As String, ByVal mod1Name As String, ByVal mod1ios As String, ByVal nc As Byte)
        msParams = params

        ReDim aNames(0)
        ReDim aIOs(0)
        aNames(0) = mod1Name
        aIOs(0) = mod1ios
        mbtNumCounters = nc
    End Sub

    Public Sub New(ByVal params As String, ByVal mod1Name As String, ByVal mod1ios As String, _
                   ByVal mod2Name As String, ByVal mod2ios As String, ByVal nc As Byte)

        msParams = params
        ReDim aNames(1)
        ReDim aIOs(1)
        aNames(0) = mod1Name
        aIOs(0) = mod1ios
        aNames(1) = mod2Name
        aIOs(1) = mod2ios
        mbtNumCounters = nc
    End Sub
    Public Sub New(ByVal params As String, ByVal mod1Name As String, ByVal mod1ios As String, _
                   ByVal mod2Name As String, ByVal mod2ios As String, _
                   ByVal mod3Name As String, ByVal mod3ios As String, ByVal nc As Byte)

        msParams = params
        ReDim aNames(2)
        ReDim aIOs(2)
        aNames(0) = mod1Name
        aIOs(0) = mod1ios
        aNames(1) = mod2Name
        aIOs(1) = mod2ios
        aNames(2) = mod3Name
        aIOs(2) = mod3ios
        mbtNumCounters = nc
    End Sub
    Public Sub New(ByVal params As String, ByVal mod1Name As String, ByVal mod1ios As String, _
                   ByVal mod2Name As String, ByVal mod2ios As String, _
                   ByVal mod3Name As String, ByVal mod3ios As String, _
                   ByVal mod4Name As String, ByVal mod4ios As String, ByVal nc As Byte)

        msParams = params
        ReDim aNames(3)
        ReDim aIOs(3)
        aNames(0) = mod1Name
        aIOs(0) = mod1ios
        aNames(1) = mod2Name
        aIOs(1) = mod2ios
        aNames(2) = mod3Name
        aIOs(2) = mod3ios
        aNames(3) = mod4Name
        aIOs(3) = mod4ios
        mbtNumCounters = nc
    End Sub

    ''' <summary>
    ''' Returns the stored array itself rather than a copy. Writing into it changes this element and
    ''' what GetRow and GetCol compare against.
    ''' </summary>
    Public ReadOnly Property IOs() As String()
        Get
            Return aIOs
        End Get
    End Property

    Public ReadOnly Property Names() As String()
        Get
            Return aNames
        End Get
    End Property

    ''' <summary>
    ''' Splits msParams into three two-character fields: "FF0FC8" gives XTIOMAP "FF", XTIOTYP "0F"
    ''' and XTIOMOD "C8". The constructors do not check the length, so a parameter string shorter
    ''' than six characters makes these Substring calls throw ArgumentOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property XTIOMAP() As String
        Get
            Return msParams.Substring(0, 2)
        End Get
    End Property

    Public ReadOnly Property XTIOTYP() As String
        Get
            Return msParams.Substring(2, 2)
        End Get
    End Property

    Public ReadOnly Property XTIOMOD() As String
        Get
            Return msParams.Substring(4, 2)
        End Get
    End Property


    ''' <summary>
    ''' Reads no instance state; it parses the string passed in, normally one entry of IOs. Field 0
    ''' of "6,2,0,0" gives 6. A string with too few fields throws IndexOutOfRangeException,
    ''' non-numeric text throws InvalidCastException, and values above 255 throw OverflowException.
    ''' </summary>
    Public ReadOnly Property NumAIs(ByVal str As String) As Byte
        Get
            Dim strs() As String = str.Split(","c)
            Return CType(strs(0), Byte)
        End Get
    End Property

    ''' <summary>
    ''' Field 1: "6,2,0,0" gives 2.
    ''' </summary>
    Public ReadOnly Property NumAOs(ByVal str As String) As Byte
        Get
            Dim strs() As String = str.Split(","c)
            Return CType(strs(1), Byte)
        End Get
    End Property

    ''' <summary>
    ''' Field 2: "0,0,4,4" gives 4.
    ''' </summary>
    Public ReadOnly Property NumDIs(ByVal str As String) As Byte
        Get
            Dim strs() As String = str.Split(","c)
            Return CType(strs(2), Byte)
        End Get
    End Property

    ''' <summary>
    ''' Field 3: "0,0,0,8" gives 8.
    ''' </summary>
    Public ReadOnly Property NumDOs(ByVal str As String) As Byte
        Get
            Dim strs() As String = str.Split(","c)
            Return CType(strs(3), Byte)
        End Get
    End Property
    ''' <summary>
    ''' As set by the table constructor, this is 4 for every row 2 cell, 8 for every row 3 cell, and
    ''' 0 everywhere else.
    ''' </summary>
    Public ReadOnly Property NumberOfCounters() As Byte
        Get
            Return mbtNumCounters
        End Get
    End Property


    ''' <summary>
    ''' Derived from the name array, so it is 1 to 4 depending on which constructor built the
    ''' element.
    ''' </summary>
    Public ReadOnly Property NumberOfModules() As Byte
        Get
            Return CByte(aNames.Length)
        End Get
    End Property


End Class

''' <summary>
''' A typed list of XPModule objects kept in CollectionBase's InnerList; Count, Clear and RemoveAt
''' come from the base class.
''' </summary>
<Serializable()> Public Class XPModules
    Inherits CollectionBase


    ''' <summary>
    ''' Appends directly to InnerList, so CollectionBase's OnValidate and OnInsert hooks are not
    ''' called. Items keep insertion order.
    ''' </summary>
    Public Sub Add(ByVal ioModule As XPModule)
        Me.InnerList.Add(ioModule)
    End Sub


    ''' <summary>
    ''' Casts the stored object back to XPModule. An index outside 0 to Count - 1 throws
    ''' ArgumentOutOfRangeException from InnerList.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As XPModule
        Get
            Return CType(Me.InnerList(Index), XPModule)
        End Get

    End Property
End Class

End Namespace
