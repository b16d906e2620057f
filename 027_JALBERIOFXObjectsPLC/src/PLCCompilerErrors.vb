Imports System.Collections

''' <summary>
''' Errors of the last compiler call, in the order they were found.
''' </summary>
Public Class PLCCompilerErrors
    Inherits CollectionBase

    Friend Function Create(ByVal iLine As Integer, ByVal eCode As ePLC_ERRORs) As PLCCompilerError
        Dim newError As New PLCCompilerError

        newError.Line = iLine
        newError.Code = eCode
        InnerList.Add(newError)
        Return newError
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As PLCCompilerError
        Get
            Return CType(InnerList(Index), PLCCompilerError)
        End Get
    End Property

End Class
