Namespace JALBERIO.FX
Public Class SmsEventArea
    Inherits CDBArea

    ''' <summary>
    ''' Present only when constructed from bytes. It then replaces the concatenated tables in Area.
    ''' </summary>
    Private maArea() As Byte
    ''' <summary>
    ''' Starts at -1, so after tables of 2 and 4 bytes it is 5, the upper bound of a 6-byte array.
    ''' </summary>
    Private miAreaLength As Integer

    Public Sub New(ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)

        moTables = New CDBTables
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

    Public Overrides ReadOnly Property Area() As Byte()
        Get
            If maArea IsNot Nothing Then Return maArea

            ' Sized from the lengths recorded by AddTable.
            Dim aArea(miAreaLength) As Byte
            Dim iCurrent As Integer

            'Loop through the areas
            For Each oTable As CDBTable In moTables
                ' Each table is placed right after the previous one.
                Array.Copy(oTable.Area, 0, aArea, iCurrent, oTable.Area.GetLength(0))
                iCurrent += oTable.Area.GetLength(0)
            Next oTable

            Return aArea
        End Get
    End Property

    Public Overrides ReadOnly Property Area(ByVal areaType As eAreaType) As Byte()
        Get
            ' The area type does not change the result here.
            Return Me.Area
        End Get
    End Property

End Class
End Namespace
