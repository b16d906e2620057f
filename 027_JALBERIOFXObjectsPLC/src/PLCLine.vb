''' <summary>
''' One source line as LoadPLCLines stores it. Line is the physical line (from 0), UsedLine the
''' code word the line gets.
''' </summary>
Public Class PLCLine
    Friend Line As Integer = 0
    Friend Label As String = ""
    Friend Instruction As String = ""
    Friend [Operator] As String = ""
    Friend Used As Boolean = False
    Friend UsedLine As Integer = 0
End Class
