Imports System.Collections

''' <summary>
''' Variables keyed by name; Create throws for a name already present.
''' </summary>
Public Class PlcVariables
    Inherits DictionaryBase

    Friend Function Create(ByVal sName As String) As PlcVariable
        Dim newPlcVar As New PlcVariable

        newPlcVar.Name = sName
        Dictionary.Add(sName, newPlcVar)
        Return newPlcVar
    End Function

    ''' <summary>
    ''' Nothing for a name not defined.
    ''' </summary>
    Public ReadOnly Property Item(ByVal sName As String) As PlcVariable
        Get
            Return CType(Dictionary(sName), PlcVariable)
        End Get
    End Property

    ''' <summary>
    ''' Enumerates the variables themselves, not their dictionary entries.
    ''' </summary>
    Public Shadows Function GetEnumerator() As IEnumerator
        Return Dictionary.Values.GetEnumerator()
    End Function

End Class
