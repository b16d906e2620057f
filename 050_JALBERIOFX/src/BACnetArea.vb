' Holds a BACnet section of the database image, either as a byte array given to the constructor or
' as a list of tables that it joins on demand. AddTable appends to the inherited moTables and
' grows a running length. Area concatenates the tables in list order. Area(areaType) rebuilds only
' the fixed tables or only the variable tables by checking each table's BACnet type. A byte array
' given to the constructor takes priority over any tables in Area.
Namespace JALBERIO.FX
    ''' <summary>
    ''' Built empty and filled through AddTable. Area returns all tables joined in the order they
    ''' were added, or the bytes given to the byte-array constructor.
    ''' </summary>
    Public Class BACnetArea
        Inherits CDBArea

        ''' <summary>
        ''' Kept separate from the base class's own area. When it is set, Area returns it unchanged
        ''' and skips the table list.
        ''' </summary>
        Private maArea As Byte()

        ''' <summary>
        ''' Holds the upper bound, not the length, of the joined image. It starts at -1, so after
        ''' tables of 20 and 14 bytes it is 33, and ReDim then yields 34 bytes.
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
                If maArea IsNot Nothing Then Return maArea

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

        ''' <summary>
        ''' Reads each table as a CDBBACnetTable and keeps only those whose Type matches the
        ''' requested area, growing the result with ReDim Preserve. When no table matches, or the
        ''' area type is neither fixed nor variable, the property returns Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property Area(ByVal areaType As eAreaType) As Byte()
            Get
                Dim index As Integer
                Dim areaIterator As IEnumerator
                Dim fixedArea As Byte()
                Dim varArea As Byte()
                Dim fixedTab As CDBBACnetTable
                Dim varTab As CDBBACnetTable

                fixedArea = Nothing
                varArea = Nothing

                If areaType = eAreaType.Fixed_Area Then

                    areaIterator = moTables.GetEnumerator
                    While areaIterator.MoveNext
                        fixedTab = areaIterator.Current

                        If fixedTab.Type = eCDBBACnetTable.BACnetFixedTable Then

                            ' The new upper bound is the new end minus one. With 8 bytes already
                            ' copied and a 6-byte table it becomes 13, giving 14 bytes, and
                            ' Preserve keeps the bytes already copied.
                            ReDim Preserve fixedArea(index + fixedTab.Area.GetLength(0) - 1)
                            fixedTab.Area.CopyTo(fixedArea, index)

                            index += fixedTab.Area.GetLength(0)

                        End If

                    End While

                    Return fixedArea

                ElseIf areaType = eAreaType.Variable_Area Then

                    areaIterator = moTables.GetEnumerator
                    While areaIterator.MoveNext
                        varTab = areaIterator.Current

                        If varTab.Type = eCDBBACnetTable.BACnetVariableTable Then

                            ReDim Preserve varArea(index + varTab.Area.GetLength(0) - 1)
                            varTab.Area.CopyTo(varArea, index)

                            index += varTab.Area.GetLength(0)

                        End If

                    End While

                    Return varArea
                End If
            End Get
        End Property
    End Class
End Namespace
