' Shared, stateless helpers for the byte encoding of exported data. They pack item, network-item
' and display references into two-byte codes whose high bits carry a reference type. They also
' convert between bytes, hex strings, bit arrays and big-endian integers. SwapBytes is what the
' table classes use to store BitConverter output big-endian.
Namespace JALBERIO.FX
Public Class ExportManager
    'Exported CpValues and References between different areas
    Public Enum eRefType
        NVISupply = 1
        OutputSupply
        CPSupply
        DistribStructSupply = 8
        DistribArraySupply
        DistribNVSupply = 24
        DistribCPSupply
        DistribLocalLink
    End Enum

    Public Enum eDisplayRefType
        ServiceParameter
        TrendParameter

        ' Members the callers use under these names.
        NM_CONTACT
    End Enum

    Public Overloads Shared Function BuildDisplayReference(ByVal expIndex As Int16, ByVal dispRefType As eDisplayRefType) As Byte()

        Dim bytes(1) As Byte

        ' An export index of -1 leaves two zero bytes. Otherwise TrendParameter (1) with index 5
        ' gives &HD8 Or 1, so the result is D9 05; an index above 255 makes CByte throw.
        If expIndex <> -1 Then
            bytes(0) = CByte(&HD8 Or dispRefType)   '11011xxx
            bytes(1) = CByte(expIndex)
        End If


        Return bytes

    End Function


    ''' <summary>
    ''' Takes two characters per byte, so "0AFF" gives {10, 255}; a trailing odd character is
    ''' dropped, and an empty string gives an empty array.
    ''' </summary>
    Public Shared Function HexToByte(ByVal hex As String) As Byte()
        Dim counter As Integer = 1, len As Integer = (hex.Length \ 2), bar(len - 1) As Byte

        For i As Integer = 0 To len - 1
            bar(i) = Convert.ToByte(Val(String.Format("{0}{1}", "&H", Mid(hex, counter, 2))))
            counter = counter + 2
        Next

        Return bar

    End Function
    Public Shared Function ByteToHex(ByVal raw() As Byte) As String
        If Not raw Is Nothing Then
            Dim i As Integer, len As Integer = raw.GetLength(0)
            Dim buffer As New System.Text.StringBuilder(len * 2)

            For i = 0 To len - 1
                buffer.Append(String.Format("{0:X2}", raw(i)))
            Next
            Return buffer.ToString

        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' X1 pads to only one digit, so {1, 255} gives "1FF" where ByteToHex gives "01FF", and
    ''' HexToByte cannot read this form back.
    ''' </summary>
    Public Shared Function ByteToHex1(ByVal raw() As Byte) As String
        If Not raw Is Nothing Then
            Dim i As Integer, len As Integer = raw.GetLength(0)
            Dim buffer As New System.Text.StringBuilder(len)

            For i = 0 To raw.GetLength(0) - 1
                buffer.Append(String.Format("{0:X1}", raw(i)))
            Next
            Return buffer.ToString

        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The result is one element longer than the string and ends in zero; a character above 255
    ''' makes Convert.ToByte throw.
    ''' </summary>
    Public Shared Function StringToByte(ByVal str As String) As Byte()
        Dim len As Integer = str.Length, outarr(len) As Byte

        For i As Integer = 0 To len - 1
            outarr(i) = Convert.ToByte(GetChar(str, i + 1))
        Next

        Return outarr
    End Function

    ''' <summary>
    ''' Returns a new reversed array and leaves the input as it is; the area classes use this to
    ''' store BitConverter's little-endian output as big-endian.
    ''' </summary>
    Public Shared Function SwapBytes(ByVal raw() As Byte) As Byte()
        Dim len As Integer = raw.GetLength(0) - 1, swapped(len) As Byte, i As Integer, maxi As Integer = len

        For i = 0 To maxi
            swapped(i) = raw(len - i)
        Next

        Return swapped
    End Function

    ''' <summary>
    ''' Reads an unsigned big-endian value with the first byte most significant, so {1, 2} gives
    ''' 258; a result beyond Int32 makes the checked arithmetic throw.
    ''' </summary>
    Public Shared Function BytesToInt32(ByVal raw() As Byte) As Int32
        Dim out As Int32, j As Integer = 1
        For i As Integer = raw.Length - 1 To 0 Step -1
            If raw(i) <> 0 Then
                out += raw(i) * j
            End If

            If i > 0 Then j *= 256
        Next

        Return out
    End Function
    Public Shared Function BytesToInt64(ByVal raw() As Byte) As Long
        Dim out As Long, j As Long = 1
        For i As Integer = raw.Length - 1 To 0 Step -1
            If raw(i) <> 0 Then
                out += raw(i) * j
            End If

            If i > 0 Then j *= 256
        Next

        Return out
    End Function

    Public Shared Function BitsToByte(ByVal bits As BitArray) As Byte
        Dim out As Byte, pow() As Byte = {1, 2, 4, 8, 16, 32, 64, 128}

        For i As Integer = 0 To (bits.Count - 1)
            out += (Convert.ToByte(bits(i)) * pow(i))
        Next

        Return out
    End Function

    Public Shared Function BitsToInt16(ByVal bits() As Byte) As Int16
        Dim out As Int16, pow() As Integer = {1, 2, 4, 8, 16, 32, 64, 128, 256, 512, 1024, 2048, 4096, 8192, 16384, 32768}

        For i As Integer = 0 To (bits.GetLength(0) - 1)
            out += (bits(i) * pow(i))
        Next

        Return out
    End Function
    Public Shared Function BitsToInt16(ByVal bits As BitArray) As Int16
        Dim out As Int16, pow() As Integer = {1, 2, 4, 8, 16, 32, 64, 128, 256, 512, 1024, 2048, 4096, 8192, 16384, 32768}

        For i As Integer = 0 To (bits.Count - 1)
            out += (Convert.ToInt16(bits(i)) * pow(i))
        Next

        Return out
    End Function

    ''' <summary>
    ''' Packs a reference type and indexes into two bytes. NVI and CP supply put the type in the top
    ''' three bits, the sub-index below it unless the sub-index is -1, and the index in byte 1. For
    ''' example, CPSupply with index 7 and sub-index 2 gives 62 07. A type outside these cases gives
    ''' two zero bytes.
    ''' </summary>
    Public Shared Function BuildItemReference(ByVal refType As eRefType, ByVal index As Int16, ByVal subIndex As Int16) As Byte()

        Dim bytes(1) As Byte, shortBytes(1) As Byte
        Dim refTypeBin As Byte = CByte(refType)

        Select Case refType
            Case eRefType.NVISupply, eRefType.CPSupply
                If (subIndex = -1) Then
                    bytes(0) = CByte(refTypeBin << 5)
                Else
                    bytes(0) = CByte(subIndex Or (refTypeBin << 5))
                End If
                bytes(1) = Convert.ToByte(index)    '99x index
            Case eRefType.OutputSupply
                bytes(0) = CByte(subIndex Or (refTypeBin << 5))
                bytes(1) = Convert.ToByte(index)    '01x index
            ' The type shifted three bits fills the top five bits (24 gives &HC0), and the second
            ' BitConverter byte of the index fills the rest. For example, DistribNVSupply with
            ' index &H0102 gives C1 02 on a little-endian machine.
            Case eRefType.DistribNVSupply, eRefType.DistribCPSupply, eRefType.DistribLocalLink
                shortBytes = System.BitConverter.GetBytes(index)
                bytes(0) = CByte(refType << 3) Or shortBytes(1)
                bytes(1) = shortBytes(0)
            Case eRefType.DistribStructSupply
                bytes(0) = CByte(refType << 4) Or Convert.ToByte(subIndex)
                bytes(1) = Convert.ToByte(index)
            ' Index bits above bit 0 go under the type nibble, and index bit 0 becomes the top bit
            ' of byte 1, so index 5 with sub-index 3 gives 92 83.
            Case eRefType.DistribArraySupply
                bytes(0) = CByte(refType << 4)
                bytes(0) = CByte(bytes(0) Or ((Convert.ToByte(index) >> 1)))
                bytes(1) = CByte(Convert.ToByte(subIndex) Or ((Convert.ToByte(index) << 7)))
        End Select

        Return bytes
    End Function
    Private Shared Function pGetBits(ByVal val As Single) As Byte()
        Dim t As Long = CLng(val), j As Integer, p As Integer
        Dim counter As Long = CLng(val)

        Do While counter > 0
            p += 1
            counter \= 2
        Loop

        Dim bits(p - 1) As Byte
        Do While t > 0
            bits(p - 1 - j) = CByte(t Mod 2)
            t \= 2
            j += 1
        Loop

        Return bits
    End Function

    ''' <summary>
    ''' The item must also be an IApplicationItem, or CType throws. In Switch format the first byte
    ''' is &amp;HC0, plus &amp;H08 when permanent, ORed with the second BitConverter byte of the
    ''' export index; the second byte is the first BitConverter byte. Other formats use &amp;H60 if
    ''' permanent or &amp;H20 otherwise, followed by the index, which must fit in a byte.
    ''' </summary>
    Public Shared Function BuildNetworkitemReference(ByVal item As Common.Items.INetworkItem, ByVal cdbFormat As Common.Types.eCDBApplicationFormat) As Byte()

        Dim itemBytes(1) As Byte, shortBytes(1) As Byte

        If cdbFormat = Common.Types.eCDBApplicationFormat.Switch Then
            itemBytes(0) = CByte(&HC0) '11000000
            If CType(item, Common.Items.IApplicationItem).IsPermanent Then
                itemBytes(0) = (itemBytes(0) Or CByte(&H8)) '00001000
            End If
            shortBytes = System.BitConverter.GetBytes(item.ExportIndex)
            itemBytes(0) = itemBytes(0) Or shortBytes(1)
            itemBytes(1) = shortBytes(0)
        Else
            If CType(item, Common.Items.IApplicationItem).IsPermanent Then
                itemBytes(0) = CByte(&H60)   '01100000
            Else        'direct w
                itemBytes(0) = CByte(&H20)   '00100000
            End If
            itemBytes(1) = CByte(item.ExportIndex)
        End If

        Return itemBytes

    End Function

End Class
End Namespace
