' Keeps a table of PLC variables keyed by name for COM clients. The interop class adds entries
' through AddVariable, and only after the compiler has accepted them. Update can rebuild the whole
' table from a compiler variable list. Because the names are the keys, each name appears at most
' once.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports JALBERIO.FX.Objects.PLC
<ComClass("0EF68D79-5A6B-41E9-9177-EA55C71BAE16", "3EB5CC17-AC51-4045-B482-ED06AF4958EC", "14DA1ED3-DCD0-4277-B5E2-1642B4645111")> _
Public Class Variables
    Inherits System.Collections.DictionaryBase

    Public Const ClassId As String = "0EF68D79-5A6B-41E9-9177-EA55C71BAE16"
    Public Const InterfaceId As String = "3EB5CC17-AC51-4045-B482-ED06AF4958EC"
    Public Const EventsId As String = "14DA1ED3-DCD0-4277-B5E2-1642B4645111"


    Private Sub Add(ByVal Name As String, ByVal newPlcVar As Variable)
        ' Dictionary.Add throws ArgumentException for a name that is already present and
        ' ArgumentNullException for Nothing.
        Dictionary.Add(Name, newPlcVar)
    End Sub


    Private Function Create(ByVal oPLCVariable As JALBERIO.FX.Objects.PLC.PlcVariable) As Variable
        Dim newPlcVar As New Variable
        Dim Name As String

        Name = oPLCVariable.VarName
        newPlcVar.Name = Name
        newPlcVar.index = oPLCVariable.VaIndex
        newPlcVar.bit = oPLCVariable.VaBit
        Add(Name, newPlcVar)
        Return newPlcVar
    End Function

    Friend Function AddVariable(ByVal sName As String, ByVal iIndex As Integer, ByVal iBit As Integer) As Variable
        Dim newPlcVar As New Variable

        newPlcVar.Name = sName
        newPlcVar.index = iIndex
        newPlcVar.bit = iBit
        Add(sName, newPlcVar)
        Return newPlcVar
    End Function

    Friend Sub Update(ByVal oPLCVariables As PlcVariables)
        Dim oPLCVariable As JALBERIO.FX.Objects.PLC.PlcVariable
        ' Each entry is created inside its own Try. One failing variable, such as a repeated name,
        ' shows a message box, and the remaining variables are still added.
        Clear()
        If (oPLCVariables.Count = 0) Then Exit Sub
        For Each oPLCVariable In oPLCVariables
            Try
                Create(oPLCVariable)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Update")

            End Try
        Next
    End Sub

    Public ReadOnly Property ItemByIndex(ByVal Index As Integer) As Variable
        Get
            ' Matches on the stored index field, not on position, and scans every entry. If
            ' several variables share an index, the one returned depends on hash table order. No
            ' match returns Nothing.
            Dim oEntry As DictionaryEntry
            Dim oVariable As Variable
            For Each oEntry In Dictionary
                oVariable = CType(oEntry.Value, Variable)
                If oVariable.index = Index Then Return oVariable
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
