' Splits a slave's byte area into a control-logic part and an optional extended block, and
' rebuilds the combined bytes from those parts on demand. The split position is a big-endian
' 16-bit index stored at bytes 32–33.
Namespace JALBERIO.FX
Public Class SlaveArea
    Inherits CDBArea

    Private cltrArea As ControlApplicationArea
    Private extendedArea As ExtendedArea

    Public Sub New(ByVal area() As Byte)
        MyBase.New(area, -1, "")
        'kell-e erre szétbontás, vagy extrahálva lesz nem a kontroller létrehozásakor?
        Me._splitArea(area)
    End Sub
    Public Sub New(ByVal area() As Byte, ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(area, fwCode, description)
        Me._splitArea(area)
    End Sub

    Private Sub _splitArea(ByVal area() As Byte)
        Dim extndBuffer(1) As Byte, startIdx As Long, counter As Long
        Dim cltrBuffer() As Byte
        Dim extndSize As Long, extndOnly() As Byte

        'extract starting index of External blocks
        startIdx = &H20 '32
        ' The area must be at least 34 bytes long for this read to succeed.
        Array.Copy(area, startIdx, extndBuffer, 0, 2)
        startIdx = ExportManager.BytesToInt64(extndBuffer)

        'split Control Logic
        If (startIdx > 0) Then
            ' For example, a 100-byte area with 00 50 at bytes 32–33 gives a start of 80. Control
            ' logic then gets bytes 0–79 and the extended block gets bytes 80–99. ReDim takes
            ' upper bounds, which is why both sizes subtract one.
            counter = startIdx - 1
            ReDim cltrBuffer(counter)
            Array.Copy(area, 0, cltrBuffer, 0, cltrBuffer.Length)
            Me.cltrArea = New ControlApplicationArea(cltrBuffer)

            'split Extended block
            extndSize = (area.Length - startIdx - 1)
            ReDim extndOnly(extndSize)
            Array.Copy(area, startIdx, extndOnly, 0, extndOnly.Length)
            Me.extendedArea = New ExtendedArea(extndOnly, MyBase.FwCode, MyBase.Description)

        Else 'ha nincs ext. block
            ' An index of 0 means there is no extended block, so the whole area becomes control
            ' logic and ExtendedBlock stays Nothing.
            Me.cltrArea = New ControlApplicationArea(area, MyBase.FwCode, MyBase.Description)
        End If



    End Sub

    Public ReadOnly Property ControlLogic() As ControlApplicationArea
        Get
            Return Me.cltrArea
        End Get
    End Property
    Public ReadOnly Property ExtendedBlock() As ExtendedArea
        Get
            Return Me.extendedArea
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt on each call from the two parts, so changes made through ControlLogic or
    ''' ExtendedBlock show up here; the bytes given to the constructor are not returned directly.
    ''' </summary>
    Public Overrides ReadOnly Property Area() As Byte()
        Get
            Dim buffer() As Byte, cLen As Integer, eLen As Integer = 0

            cLen = Me.cltrArea.Area.Length
            If Not Me.extendedArea Is Nothing Then eLen = Me.extendedArea.Area.Length

            ReDim buffer(cLen + eLen - 1)

            Array.Copy(Me.cltrArea.Area, 0, buffer, 0, cLen)
            If Not Me.extendedArea Is Nothing Then Array.Copy(Me.extendedArea.Area, 0, buffer, cLen, eLen)

            Return buffer
        End Get
    End Property

End Class
End Namespace
