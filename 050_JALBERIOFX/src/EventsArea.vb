' Events area of the database image, kept either as raw bytes from the constructor or as tables
' appended with AddTable and joined in order by Area. The length starts at -1 and grows with each
' added table, so the joined array is exactly their combined size. Area(areaType) ignores the type
' and returns the same bytes as Area.
Namespace JALBERIO.FX
    Public Class EventsArea
        Inherits CDBArea

        Private maArea As Byte()

        ''' <summary>
        ''' Upper bound of the joined image: tables of 12 and 8 bytes make it 19, which gives a
        ''' 20-byte array.
        ''' </summary>
        Private miAreaLength As Integer

        Public Sub New(ByVal fwCode As Short, ByVal description As String)
            MyBase.New(fwCode, description)
            ' nCDBbase
            moTables = New CDBTables
            miAreaLength = -1
        End Sub

        Public Sub New(ByVal area As Byte(), ByVal fwCode As Short, ByVal description As String)
            MyBase.new(fwCode, description)
            maArea = area
            moTables = New CDBTables
            miAreaLength = -1
        End Sub

        Public Sub AddTable(ByVal table As CDBTable)
            moTables.Add(table)
            miAreaLength += table.Area.GetLength(0)
        End Sub

        Public Overrides ReadOnly Property Area() As Byte()
            Get
                ' Raw bytes, when given, take priority over any added tables.
                If maArea IsNot Nothing Then
                    Return maArea
                End If

                Dim fullArea As Byte()
                Dim index As Integer

                ReDim fullArea(miAreaLength)

                Dim _Enumerator As IEnumerator = moTables.GetEnumerator
                While _Enumerator.MoveNext
                    Dim table As CDBTable = _Enumerator.Current

                    Array.Copy(table.Area, 0, fullArea, index, table.Area.GetLength(0))
                    index += table.Area.GetLength(0)

                End While

                Return fullArea
            End Get
        End Property

        Public Overrides ReadOnly Property Area(ByVal areaType As eAreaType) As Byte()
            Get
                Return Area()
            End Get
        End Property
    End Class
End Namespace
