' Patches an extended header in place, with a big-endian 16-bit checksum at bytes 0–1 and a
' big-endian 32-bit size at bytes 2–5.
Namespace JALBERIO.FX
Public Class ExtendedHeaderTable
    Inherits CDBApplicationTable

    Private maArea() As Byte
    Private Const CHECKSUM_INDEX As Integer = 0
    Private Const SIZE_INDEX As Integer = 2

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description, type)
    End Sub

    Public Sub UpdateChecksum(ByVal dataChk As UInt16)
        Dim chksumBytes() As Byte = ExportManager.SwapBytes(BitConverter.GetBytes(dataChk))
        chksumBytes.CopyTo(MyBase.Area, CHECKSUM_INDEX)
    End Sub

    ''' <summary>
    ''' Replaces the stored size outright instead of adding to it, unlike
    ''' DescriptorHeaderTable.UpdateSize; a size of 300 writes 00 00 01 2C.
    ''' </summary>
    Public Sub UpdateSize(ByVal size As Integer)
        Dim refBytes As Byte() = New Byte(3) {}
        'szorzat a méret
        refBytes = BitConverter.GetBytes(size)  'mindig mérettel update, nem offsettel!
        ExportManager.SwapBytes(refBytes).CopyTo(MyBase.Area, SIZE_INDEX)
    End Sub

End Class
End Namespace
