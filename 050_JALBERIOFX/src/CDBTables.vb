' Ordered list of CDBTable objects with lookups by position or by table kind. Each lookup by kind
' is a linear scan that returns the first match, or Nothing if no table matches.
Namespace JALBERIO.FX
Public Class CDBTables
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal table As CDBTable)
        Me.InnerList.Add(table)
    End Sub

    ''' <summary>
    ''' Inserts the table before the given position and shifts later tables back; the index must lie
    ''' between 0 and Count, or ArrayList throws.
    ''' </summary>
    Public Sub Add(ByVal table As CDBTable, ByVal index As Integer)
        Me.InnerList.Insert(index, table)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As CDBTable
        Get
            Return DirectCast(Me.InnerList(index), CDBTable)
        End Get
    End Property

    ''' <summary>
    ''' Every table scanned before a match must be a CDBApplicationTable, or DirectCast throws
    ''' InvalidCastException. The display and event lookups below keep the same rule with their own
    ''' classes.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Type As eCDBApplicationTable) As CDBTable
        Get
            For i As Integer = 0 To Me.InnerList.Count - 1
                If (DirectCast(Me.InnerList(i), CDBApplicationTable).Type = Type) Then Return DirectCast(Me.InnerList(i), CDBTable)
            Next

            Return Nothing
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Type As eCDBDisplayTable) As CDBTable
        Get
            For i As Integer = 0 To Me.InnerList.Count - 1
                If (DirectCast(Me.InnerList(i), CDBDisplayTable).Type = Type) Then Return DirectCast(Me.InnerList(i), CDBTable)
            Next

            Return Nothing
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Type As eCDBEventTable) As CDBTable
        Get
            For i As Integer = 0 To Me.InnerList.Count - 1
                If (DirectCast(Me.InnerList(i), CDBEventTable).Type = Type) Then Return DirectCast(Me.InnerList(i), CDBTable)
            Next

            Return Nothing
        End Get
    End Property
End Class
End Namespace
