' Area built from printer event tables. When bytes are supplied at construction it returns them;
' otherwise it joins the added tables' bytes in the order AddTable received them.
Namespace JALBERIO.FX
Public Class PrinterEventArea
    Inherits CDBArea
    Private maArea() As Byte
    Private miAreaLength As Integer

    Public Sub New(ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)
        moTables = New CDBTables
        ' Starts at -1 so that, after tables are added, it equals the total length minus one,
        ' which is the upper bound Dim needs. For example, tables of 4 and 6 bytes leave 9, giving
        ' a 10-byte buffer.
        miAreaLength = -1
    End Sub
    Public Sub New(ByVal area() As Byte, ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)
        maArea = area
        moTables = New CDBTables
        miAreaLength = -1
    End Sub
    Public Sub AddTable(ByVal table As CDBTable)
        moTables.Add(table)
        miAreaLength += table.Area.GetLength(0)
    End Sub

    Public Overloads Overrides ReadOnly Property Area() As System.Byte()
        Get
            ' Supplied bytes take precedence, so tables added afterwards are not part of the
            ' result.
            If maArea IsNot Nothing Then Return maArea
            Dim buffer(miAreaLength) As Byte, pos As Integer

            For Each tbl As CDBTable In moTables
                Array.Copy(tbl.Area, 0, buffer, pos, tbl.Area.GetLength(0))
                pos += tbl.Area.GetLength(0)
            Next

            Return buffer
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property [Area](ByVal areaType As eAreaType) As Byte()
        Get
            Return Me.Area
        End Get
    End Property

End Class
End Namespace
