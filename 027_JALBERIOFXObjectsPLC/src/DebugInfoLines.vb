Imports System.Collections

Public Class DebugInfoLines
    Inherits CollectionBase

    ''' <summary>
    ''' Appends in call order without checking for duplicates, so Item(i) is the i-th line created.
    ''' </summary>
    Friend Function Create(ByVal iLineIndex As Integer, ByVal iUsedLineIndex As Integer) As DebugInfoLine
        Dim newLine As New DebugInfoLine

        newLine.LineIndex = iLineIndex
        newLine.UsedLineIndex = iUsedLineIndex
        InnerList.Add(newLine)
        Return newLine
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As DebugInfoLine
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the inner
            ' list.
            Return CType(InnerList(Index), DebugInfoLine)
        End Get
    End Property

End Class
