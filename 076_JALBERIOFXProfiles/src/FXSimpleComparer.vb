Imports System.Collections


Namespace JALBERIO.FX.Profiles
    ''' <summary>
    ''' Compare two simple objects using IComparer
    ''' </summary>
    Class FXSimpleComparer
        Implements IComparer

        ''' <summary>
        ''' Compare by index. For IComparer
        ''' </summary>
        ''' <param name="x">Object 1</param>
        ''' <param name="y">Object 2</param>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim Cp1 As FXDeviceCP
            Dim Cp2 As FXDeviceCP

            ' Nothing sorts before any item, and two Nothings compare equal.
            If x Is Nothing And y Is Nothing Then
                Return 0
            ElseIf x Is Nothing Then
                Return -1
            ElseIf y Is Nothing Then
                Return 1
            End If

            ' Every non-Nothing item must be an FXDeviceCP, or the cast throws
            ' InvalidCastException.
            Cp1 = CType(x, FXDeviceCP)
            Cp2 = CType(y, FXDeviceCP)

            ' Ascending by Index: indexes 2 and 5 give -1, and 5 and 2 give 1.
            If Cp1.Index = Cp2.Index Then
                Return 0
            ElseIf Cp1.Index > Cp2.Index Then
                Return 1
            End If
            Return -1
        End Function

    End Class
End Namespace
