''' <summary>
''' The PLC instruction-list compiler over mMain. Every instance works on mMain's one set of tables,
''' so variables added here or loaded from a .var file stay for the calls that load none
''' (Compile3, GenerateDebugInfo2/3). The Compile and GenerateDebugInfo calls return the number of
''' errors, listed in Errors.
''' </summary>
Public Class Compiler

    Public Sub New()
        If plcInstrs Is Nothing Then plcInstrs = New PlcInstructions
        If plcLns Is Nothing Then plcLns = New PLCLines
        If logicVariables Is Nothing Then logicVariables = New PlcVariables
        If memoryVariables Is Nothing Then memoryVariables = New PlcVariables
        If plcErrors Is Nothing Then plcErrors = New PLCCompilerErrors
        If dbgInfoLines Is Nothing Then dbgInfoLines = New DebugInfoLines
    End Sub

    Public ReadOnly Property Errors() As PLCCompilerErrors
        Get
            Errors = plcErrors
        End Get
    End Property

    ''' <summary>
    ''' Filled by GenerateDebugInfo3.
    ''' </summary>
    Public ReadOnly Property DebugInfoLines() As DebugInfoLines
        Get
            DebugInfoLines = dbgInfoLines
        End Get
    End Property

    Public Sub ClearAllVariables()
        logicVariables.Clear()
        memoryVariables.Clear()
    End Sub

    ''' <summary>
    ''' False, with one error in Errors, for a name already defined or an address outside the
    ''' MAX_LVARs logic bits (byte 0 to FF, bit 0 to 7) or an empty name.
    ''' </summary>
    Public Function AddLogicVariable(ByVal sName As String, ByVal iIndex As Integer, ByVal iBit As Integer) As Boolean
        Dim v As PlcVariable
        Dim e As PLCCompilerError

        plcErrors.Clear()
        If iIndex >= 0 And iIndex < MAX_LVARs \ 8 And iBit >= 0 And iBit <= 7 And Len(sName) > 0 Then
            If logicVariables.Item(sName.ToUpper) Is Nothing Then
                v = logicVariables.Create(sName.ToUpper)
                v.index = iIndex
                v.bit = iBit
                Return True
            End If
        End If
        e = plcErrors.Create(0, ePLC_ERRORs.eERR_LOGIC_VAR_ADDING)
        e.Advanced = sName
        Return False
    End Function

    ''' <summary>
    ''' False, with one error in Errors, for a name already defined or an index outside the
    ''' MAX_MVARs memory variables or an empty name.
    ''' </summary>
    Public Function AddMemoryVariable(ByVal sName As String, ByVal iIndex As Integer) As Boolean
        Dim v As PlcVariable
        Dim e As PLCCompilerError

        plcErrors.Clear()
        If iIndex >= 0 And iIndex < MAX_MVARs And Len(sName) > 0 Then
            If memoryVariables.Item(sName.ToUpper) Is Nothing Then
                v = memoryVariables.Create(sName.ToUpper)
                v.index = iIndex
                Return True
            End If
        End If
        e = plcErrors.Create(0, ePLC_ERRORs.eERR_MEMORY_VAR_ADDING)
        e.Advanced = sName
        Return False
    End Function

    Public Function Compile1(ByVal srcFile As String, ByVal varFile As String, ByRef hexData As String) As Integer
        Return plcCompile1(srcFile, varFile, hexData)
    End Function

    Public Function Compile2(ByVal srcFile As String, ByVal varFile As String, ByVal hexFilePath As String) As Integer
        Return plcCompile2(srcFile, varFile, hexFilePath)
    End Function

    Public Function Compile3(ByVal srcFile As String, ByRef hexData As String) As Integer
        Return plcCompile3(srcFile, hexData)
    End Function

    Public Function GenerateDebugInfo(ByVal srcFile As String, ByVal varFile As String, ByVal dbgFilePath As String) As Integer
        Return plcGenerateDebugInfo(srcFile, varFile, dbgFilePath)
    End Function

    Public Function GenerateDebugInfo2(ByVal srcFile As String, ByVal dbgFilePath As String) As Integer
        Return plcGenerateDebugInfo2(srcFile, dbgFilePath)
    End Function

    Public Function GenerateDebugInfo3(ByVal srcFile As String) As Integer
        Return plcGenerateDebugInfo3(srcFile)
    End Function

End Class
