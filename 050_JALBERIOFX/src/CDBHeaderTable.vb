' Header table whose checksum (bytes 0–1) and application ID (bytes 10–11) are patched in place in
' the bytes held by CDBTable, each as a big-endian 16-bit value.
Namespace JALBERIO.FX
Public Class CDBHeaderTable
    Inherits CDBApplicationTable

    Private maArea() As Byte
    Private Const CHECKSUM_INDEX As Integer = 0
    Private Const APPLICATION_ID_INDEX As Integer = 8 '10

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description, type)
    End Sub

    Public Sub UpdateChecksum(ByVal dataChk As UInt16)
        ' For example, &H1234 comes out of BitConverter as 34 12 on a little-endian machine and
        ' becomes 12 34 after the swap, which lands in bytes 0–1.
        Dim chksumBytes() As Byte = ExportManager.SwapBytes(BitConverter.GetBytes(dataChk))
        chksumBytes.CopyTo(MyBase.Area, CHECKSUM_INDEX)
    End Sub

    Public Sub UpdateApplicationID(ByVal dataXor As UInt16)
        Dim appIDBytes() As Byte = ExportManager.SwapBytes(BitConverter.GetBytes(dataXor))
        appIDBytes.CopyTo(MyBase.Area, APPLICATION_ID_INDEX + 2)
    End Sub
End Class
End Namespace
