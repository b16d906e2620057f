' Mirrors the compiler's debug-line list as a collection that COM clients can read. Update runs
' after debug info is generated: it empties the list, then passes each source line to Create,
' which copies it into a new DbgInfoLine and appends it. The contents therefore always reflect the
' latest refresh. Clients read entries by zero-based position or by enumeration.
Imports System.ComponentModel
Imports JALBERIO.FX.Objects.PLC

<ComClass("93AEF2D4-B06C-40AA-A205-CE29913B782A", "7FA32B35-DCC3-4E47-87AD-AD2B0EEA8A2A", "2C8C8C63-3BC6-4A92-B591-FDCDA7129F88")> _
Public Class DbgInfoLines
    Inherits CollectionBase

    Public Const ClassId As String = "93AEF2D4-B06C-40AA-A205-CE29913B782A"
    Public Const InterfaceId As String = "7FA32B35-DCC3-4E47-87AD-AD2B0EEA8A2A"
    Public Const EventsId As String = "2C8C8C63-3BC6-4A92-B591-FDCDA7129F88"

    Private Sub Add(ByVal newDbgInfoLine As DbgInfoLine)
        InnerList.Add(newDbgInfoLine)
    End Sub


    Private Function Create(ByVal oDebugInfoLine As DebugInfoLine) As DbgInfoLine
        Dim newDbgInfoLine As New DbgInfoLine

        newDbgInfoLine.LineIndex = oDebugInfoLine.Index
        newDbgInfoLine.UsedLineIndex = oDebugInfoLine.UsedIndex
        Add(newDbgInfoLine)
        Return newDbgInfoLine
    End Function

    Friend Sub Update(ByVal oPLCDebugInfoLines As DebugInfoLines)
        Dim oPLCDebugInfoLine As DebugInfoLine
        ' Clearing first means an empty source leaves this list empty instead of keeping the old
        ' lines.
        Clear()
        If (oPLCDebugInfoLines.Count = 0) Then Exit Sub

        For Each oPLCDebugInfoLine In oPLCDebugInfoLines
            Create(oPLCDebugInfoLine)
        Next

    End Sub

    Public ReadOnly Property ItemByIndex(ByVal Index As Integer) As DbgInfoLine
        Get
            ' Positions are zero-based. With three lines, Index 2 returns the third line. Index 3
            ' passes this check, but the loop finds no match and returns Nothing, as it does for
            ' any negative value.
            If (Index > Count) Then Return Nothing


            Dim oDbgInfoLine As DbgInfoLine
            Dim i As Integer = 0
            For Each oDbgInfoLine In InnerList
                If i = Index Then Return oDbgInfoLine
                i = i + 1
            Next
            Return Nothing

        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Shadows Function GetEnumerator() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator()
    End Function
End Class
