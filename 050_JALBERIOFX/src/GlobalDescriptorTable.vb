' Reads and patches a global descriptor entry. Byte 0 is the descriptor ID read as eAreaType, and
' bytes 2–5 and 6–9 hold the referenced area's size and offset as big-endian 32-bit values. Reads
' copy four bytes and decode them after SwapBytes. Writes go straight into the array held by
' CDBTable, so every holder of that array sees them.
Namespace JALBERIO.FX
Public Class GlobalDescriptorTable
    Inherits CDBApplicationTable

    'três értéket kell módosítani: desc ID, area methods sizeLength, methodsOffset 
    'desc ID: cím (tetszőleges), camp (TABLES), type (abs), desc azonosító (DEFINED IN TABLE)
    Private Const REF_AREA_SIZE_INDEX As Integer = 2
    Private Const REF_AREA_SIZE_LENGTH As Integer = 4
    Private Const OFFSET_INDEX As Integer = 6
    Private Const OFFSET_SIZE As Integer = 4
    Private maArea() As Byte

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description, type)
    End Sub

    ''' <summary>
    ''' Casts byte 0 without checking that it names a defined eAreaType member.
    ''' </summary>
    Public ReadOnly Property DescriptorID() As eAreaType
        Get
            Dim ver() As Byte = MyBase.Area
            Return CType(ver(0), eAreaType)
        End Get
    End Property
    Public ReadOnly Property ReferencedAreaSize() As Integer
        Get
            Dim size(3) As Byte, referencedSize As Integer
            Array.Copy(MyBase.Area, REF_AREA_SIZE_INDEX, size, 0, REF_AREA_SIZE_LENGTH)
            ' For example, stored 00 00 00 40 reads as 64.
            referencedSize = BitConverter.ToInt32(ExportManager.SwapBytes(size), 0)
            ReferencedAreaSize = referencedSize
        End Get
    End Property
    Public ReadOnly Property ReferencedAreaOffset() As Integer
        Get
            Dim offset(3) As Byte, areaOffset As Integer
            Array.Copy(MyBase.Area, OFFSET_INDEX, offset, 0, OFFSET_SIZE)   'módosítás
            areaOffset = BitConverter.ToInt32(ExportManager.SwapBytes(offset), 0)
            ReferencedAreaOffset = areaOffset
        End Get
    End Property
    ''' <summary>
    ''' Accumulates: a stored size of 100 plus 20 writes 120, so passing the same content twice
    ''' counts it twice.
    ''' </summary>
    Public Sub UpdateReferencedAreaSize(ByVal size As Integer)
        Dim fourBytes As Byte() = New Byte(3) {}
        Dim szorzat As Byte() = New Byte(3) {}

        System.Array.Copy(MyBase.Area, REF_AREA_SIZE_INDEX, fourBytes, 0, REF_AREA_SIZE_LENGTH)
        Dim nr As Integer = BitConverter.ToInt32(ExportManager.SwapBytes(fourBytes), 0)
        Dim total As Integer = nr + size
        szorzat = BitConverter.GetBytes(total)  'mindig mérettel update, nem offsettel!
        ExportManager.SwapBytes(szorzat).CopyTo(MyBase.Area, REF_AREA_SIZE_INDEX)
    End Sub
    ''' <summary>
    ''' Overwrites bytes 6–9 with the given offset, so an offset of 512 writes 00 00 02 00.
    ''' </summary>
    Public Sub UpdateReferencedAreaOffset(ByVal offset As Integer)
        Dim szorzat As Byte() = New Byte(3) {}
        szorzat = BitConverter.GetBytes(offset)  'mindig mérettel update, nem offsettel!
        ExportManager.SwapBytes(szorzat).CopyTo(MyBase.Area, OFFSET_INDEX)
    End Sub

End Class
End Namespace
