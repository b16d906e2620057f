' Holds the errors the compiler reported after its most recent operation, in a form COM clients
' can read. Update clears the list. It then passes each compiler error to Create, which copies the
' line, code, category, description and advanced text into a new PlcError and appends it. The
' interop class calls Update after every compiler call, so earlier errors never pile up.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
<ComClass("27648645-66A9-4a74-BA41-2CC5F25C1D2E", "D0BAC77A-35E5-412d-9572-31D91764EE22", "9196ADBF-BE10-48c9-AA5A-970B53FDC846")> _
Public Class PlcErrors
    Inherits CollectionBase

    Public Const ClassId As String = "27648645-66A9-4a74-BA41-2CC5F25C1D2E"
    Public Const InterfaceId As String = "D0BAC77A-35E5-412d-9572-31D91764EE22"
    Public Const EventsId As String = "9196ADBF-BE10-48c9-AA5A-970B53FDC846"

    Private Sub Add(ByVal newPlcError As PlcError)
        InnerList.Add(newPlcError)
    End Sub


    Private Function Create(ByVal oPLCCompilerError As JALBERIO.FX.Objects.PLC.PLCCompilerError) As PlcError
        Dim newPlcError As New PlcError

        newPlcError.Line = oPLCCompilerError.ErrorLine
        ' The object is stored before its other fields are set. This works because the list holds
        ' the same reference that the following lines fill in.
        Add(newPlcError)
        newPlcError.Code = oPLCCompilerError.ErrorCode
        newPlcError.Category = oPLCCompilerError.ErrorCategory
        newPlcError.Description = oPLCCompilerError.ErrorDescription
        newPlcError.Advanced = oPLCCompilerError.ErrorAdvancedInfo
        Return newPlcError
    End Function

    Friend Sub Update(ByVal oPLCCompilerErrors As JALBERIO.FX.Objects.PLC.PLCCompilerErrors)
        Dim oPLCCompilerError As JALBERIO.FX.Objects.PLC.PLCCompilerError
        Clear()
        If (oPLCCompilerErrors.Count = 0) Then Exit Sub
        For Each oPLCCompilerError In oPLCCompilerErrors
            Create(oPLCCompilerError)
        Next
    End Sub

    Public ReadOnly Property ItemByIndex(ByVal Index As Integer) As PlcError
        Get
            ' Positions are zero-based. An Index equal to Count, or a negative one, falls through
            ' the loop and returns Nothing.
            If (Index > Count) Then Return Nothing


            Dim oPlcError As PlcError
            Dim i As Integer = 0
            For Each oPlcError In InnerList
                If i = Index Then Return oPlcError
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
