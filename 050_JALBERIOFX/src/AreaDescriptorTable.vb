' Reads and rewrites two big-endian 32-bit fields inside a descriptor's byte area: the referenced
' area's size at bytes 2–5 and its offset at bytes 6–9. Reads copy four bytes, reverse them with
' ExportManager.SwapBytes and decode them with BitConverter. Writes take the reverse path straight
' into the array held by CDBTable.
Namespace JALBERIO.FX
Public Class AreaDescriptorTable
    Inherits CDBApplicationTable

    'három vagy négy értéket kell módosítani: Címet nem, típus? (TYPE1), sizeLength, methodsOffset 
    Private Const REF_AREA_SIZE_INDEX As Integer = 2
    Private Const REF_AREA_SIZE_LENGTH As Integer = 4
    Private Const OFFSET_INDEX As Integer = 6
    Private Const OFFSET_SIZE As Integer = 4
    Private maArea() As Byte

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description, type)
    End Sub

    Public ReadOnly Property ReferencedAreaSize() As Integer
        Get
            Dim size(3) As Byte, referencedSize As Integer
            Array.Copy(MyBase.Area, REF_AREA_SIZE_INDEX, size, 0, REF_AREA_SIZE_LENGTH)
            ' Reversing before ToInt32 reads the field as big-endian on a little-endian machine,
            ' so stored 00 00 01 00 gives 256.
            referencedSize = BitConverter.ToInt32(ExportManager.SwapBytes(size), 0)
            ReferencedAreaSize = referencedSize
        End Get
    End Property
    Public ReadOnly Property ReferencedAreaOffset() As Integer
        Get
            Dim offset(3) As Byte, areaOffset As Integer
            Array.Copy(MyBase.Area, OFFSET_INDEX, offset, 0, OFFSET_SIZE)
            areaOffset = BitConverter.ToInt32(ExportManager.SwapBytes(offset), 0)
            ReferencedAreaOffset = areaOffset
        End Get
    End Property
    ''' <summary>
    ''' Replaces bytes 6–9 with the new offset rather than adding it to the old value.
    ''' </summary>
    Public Sub UpdateReferencedAreaOffset(ByVal offset As Integer)
        Dim szorzat As Byte() = New Byte(3) {}
        szorzat = BitConverter.GetBytes(offset)  'mindig mérettel update, nem offsettel!
        ExportManager.SwapBytes(szorzat).CopyTo(MyBase.Area, OFFSET_INDEX)
    End Sub

End Class
End Namespace
