' Patches a descriptor header in place. It holds a big-endian 16-bit checksum at bytes 0–1, a
' big-endian 32-bit size at bytes 2–5 and a one-byte descriptor count at byte 6.
Namespace JALBERIO.FX
Public Class DescriptorHeaderTable
    Inherits CDBApplicationTable

    Private Const CHECKSUM_INDEX As Integer = 0
    Private Const SIZE_INDEX As Integer = 2
    Private Const SIZE_LENGTH As Integer = 4
    Private Const NUM_OF_DESCRIPTORS_INDEX As Integer = 6
    Private maArea() As Byte

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description, type)
    End Sub

    Public Sub UpdateChecksum(ByVal dataChk As UInt16)
        Dim chksumBytes() As Byte = ExportManager.SwapBytes(BitConverter.GetBytes(dataChk))
        chksumBytes.CopyTo(MyBase.Area, CHECKSUM_INDEX)
    End Sub

    ''' <summary>
    ''' Adds to the stored size instead of replacing it, so stored 00 00 00 10 plus a size of 8
    ''' writes 00 00 00 18. Because calls accumulate, each piece's size should be passed only once.
    ''' </summary>
    Public Sub UpdateSize(ByVal size As Integer)
        Dim fourBytes As Byte() = New Byte(3) {}
        Dim szorzat As Byte() = New Byte(3) {}

        System.Array.Copy(MyBase.Area, SIZE_INDEX, fourBytes, 0, SIZE_LENGTH)
        Dim nr As Integer = BitConverter.ToInt32(ExportManager.SwapBytes(fourBytes), 0)
        Dim total As Integer = nr + size
        szorzat = BitConverter.GetBytes(total)  'mindig mérettel update, nem offsettel!
        ExportManager.SwapBytes(szorzat).CopyTo(MyBase.Area, SIZE_INDEX)

    End Sub

    Public Sub UpdateNumberOfDescriptors(ByVal numOfDescriptors As Integer)
        Dim nr(0) As Byte
        ' CByte throws OverflowException for counts outside 0–255.
        nr(0) = CByte(numOfDescriptors)
        nr.CopyTo(MyBase.Area, NUM_OF_DESCRIPTORS_INDEX)
    End Sub
End Class
End Namespace
