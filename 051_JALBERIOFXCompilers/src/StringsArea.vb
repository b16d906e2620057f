' Collects messages as byte arrays in one Shared list and joins them, in the order added, into a
' single byte block that is wrapped in a CDBStringsArea. Every caller adds to the same list, and
' nothing in this class clears it.
Namespace JALBERIO.FX.Compilers
Friend Class StringsArea
#Region " Fields "
    Private Shared _StringsArea As New ArrayList
#End Region
    Friend Shared Sub Add(ByVal sMessage As String)
        Dim yBytes() As Byte = ExportManager.StringToByte(sMessage)
        _StringsArea.Add(yBytes)
    End Sub

    ''' <summary>
    ''' Sum of the lengths of all stored messages, which is where the next added message would
    ''' start; 0 when the list is empty.
    ''' </summary>
    Friend Shared ReadOnly Property Offset() As Integer
        Get
            Dim nOffset As Integer
            For nItem As Integer = 0 To _StringsArea.Count - 1
                Dim aItem As Array = DirectCast(_StringsArea(nItem), Array)
                nOffset += aItem.Length
            Next
            Return nOffset
        End Get
    End Property

    Friend Shared ReadOnly Property a() As CDBStringsArea
        Get
            Dim sa As New CDBStringsArea(-1, "String Area")
            ' With no messages, Offset - 1 is -1, which gives an empty array.
            Dim sArrArea(Offset - 1) As Byte
            Dim nIntVal As Integer
            For Each msg As Array In _StringsArea
                msg.CopyTo(sArrArea, nIntVal)
                nIntVal += msg.Length
            Next
            Dim sAreaTable As New CDBTable(sArrArea, -1, "")
            sa.AddTable(sAreaTable)

            Return sa
        End Get
    End Property
End Class
End Namespace
