' Wraps one compiler instance for COM callers. Each public method passes its arguments to the
' compiler, then rebuilds the Errors collection from the compiler's error list, so Errors
' describes only the most recent call. Variables that the compiler accepts are copied into two
' local tables. GenerateDebugInfo3 also refreshes the debug-line collection. The compiler and all
' the collections live as long as this object and are shared by every call.
Imports System.Runtime.InteropServices
Imports JALBERIO.FX.Objects.PLC


<ComClass("2BE5F48A-D9EF-41A5-83C9-2593C85C13E4", "A1B9837A-1310-47B2-9E9D-A46251C8E07E", "33846DC7-FE03-47F4-BCD1-A08C50277232")> _
Public Class PLCCompilerInterop

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Privates
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    Dim oCompiler As New JALBERIO.FX.Objects.PLC.Compiler
    ''' <summary>
    ''' The properties hand out these collections by reference, so clients see later refreshes
    ''' without fetching them again.
    ''' </summary>
    Dim oPlcErrors As New PlcErrors
    Dim oLogicVariables As New Variables
    Dim oMemoryVariables As New Variables
    Dim oDbgInfoLines As New DbgInfoLines


    Public Const ClassId As String = "2BE5F48A-D9EF-41A5-83C9-2593C85C13E4"
    Public Const InterfaceId As String = "A1B9837A-1310-47B2-9E9D-A46251C8E07E"
    Public Const EventsId As String = "33846DC7-FE03-47F4-BCD1-A08C50277232"

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Properties
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    ReadOnly Property Errors() As PlcErrors
        Get
            Errors = oPlcErrors
        End Get
    End Property

    ReadOnly Property VariablesLogic() As Variables
        Get
            VariablesLogic = oLogicVariables
        End Get
    End Property

    ReadOnly Property VariablesMemory() As Variables
        Get
            VariablesMemory = oMemoryVariables
        End Get
    End Property

    ReadOnly Property DbgInfoLines() As DbgInfoLines
        Get
            DbgInfoLines = oDbgInfoLines
        End Get
    End Property

    ''' <summary>
    ''' Clears the local tables together with the compiler's own variables, so the two sides stay in
    ''' step.
    ''' </summary>
    Sub ClearAllVariables()
        oLogicVariables.Clear()
        oMemoryVariables.Clear()
        oCompiler.ClearAllVariables()
    End Sub

    Function AddLogicVariable(ByVal sName As String, ByVal iIndex As Integer, ByVal iBit As Integer) As Boolean
        Dim bRet As Boolean
        bRet = oCompiler.AddLogicVariable(sName, iIndex, iBit)
        ' The local table is updated only on success, so it never lists a variable the compiler
        ' rejected. The errors are refreshed in either case.
        If (bRet = True) Then
            oLogicVariables.AddVariable(sName, iIndex, iBit)
        End If
        oPlcErrors.Update(oCompiler.Errors)

        Return bRet
    End Function

    Function AddMemoryVariable(ByVal sName As String, ByVal iIndex As Integer) As Boolean
        Dim bRet As Boolean
        bRet = oCompiler.AddMemoryVariable(sName, iIndex)
        If (bRet = True) Then
            ' Memory variables have no bit, so 0 is stored in its place.
            oMemoryVariables.AddVariable(sName, iIndex, 0)
        End If
        oPlcErrors.Update(oCompiler.Errors)

        Return bRet
    End Function

    Function Compile1(ByVal srcFile As String, ByVal varFile As String, ByRef hexData As String) As Integer
        Dim iRet As Integer
        ' hexData is passed ByRef and filled by the compiler. The return code is passed back
        ' unchanged.
        iRet = oCompiler.Compile1(srcFile, varFile, hexData)
        oPlcErrors.Update(oCompiler.Errors)
        Return iRet
    End Function

    Function Compile2(ByVal srcFile As String, ByVal varFile As String, ByVal hexFilePath As String) As Integer
        Dim iRet As Integer
        iRet = oCompiler.Compile2(srcFile, varFile, hexFilePath)
        oPlcErrors.Update(oCompiler.Errors)
        Return iRet
    End Function

    Function Compile3(ByVal srcFile As String, ByRef hexData As String) As Integer
        Dim iRet As Integer
        iRet = oCompiler.Compile3(srcFile, hexData)
        oPlcErrors.Update(oCompiler.Errors)
        Return iRet
    End Function

    Function GenerateDebugInfo(ByVal srcFile As String, ByVal varFile As String, ByVal dbgFilePath As String) As Integer
        Dim iRet As Integer
        iRet = oCompiler.GenerateDebugInfo(srcFile, varFile, dbgFilePath)
        oPlcErrors.Update(oCompiler.Errors)
        Return iRet
    End Function

    Function GenerateDebugInfo2(ByVal srcFile As String, ByVal dbgFilePath As String) As Integer
        Dim iRet As Integer
        iRet = oCompiler.GenerateDebugInfo2(srcFile, dbgFilePath)
        oPlcErrors.Update(oCompiler.Errors)
        Return iRet
    End Function

    Function GenerateDebugInfo3(ByVal srcFile As String) As Integer
        Dim iRet As Integer
        iRet = oCompiler.GenerateDebugInfo3(srcFile)
        ' Only this variant copies the compiler's in-memory debug lines. The other
        ' GenerateDebugInfo calls leave DbgInfoLines as it was.
        oDbgInfoLines.Update(oCompiler.DebugInfoLines)
        oPlcErrors.Update(oCompiler.Errors)
        Return iRet
    End Function


End Class
