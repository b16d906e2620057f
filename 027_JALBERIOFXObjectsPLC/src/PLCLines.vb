Imports System.Collections

''' <summary>
''' Source lines in file order.
''' </summary>
Public Class PLCLines
    Inherits CollectionBase

    Friend Function Create(ByVal iLine As Integer) As PLCLine
        Dim newLine As New PLCLine

        newLine.Line = iLine
        InnerList.Add(newLine)
        Return newLine
    End Function

    ''' <summary>
    ''' First line carrying this label, or Nothing.
    ''' </summary>
    Friend Function ItemByLabel(ByVal sLabel As String) As PLCLine
        Dim oLine As PLCLine
        For Each oLine In InnerList
            If oLine.Label = sLabel Then Return oLine
        Next
        Return Nothing
    End Function

End Class
