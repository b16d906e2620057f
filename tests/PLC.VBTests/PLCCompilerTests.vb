Imports System.IO
Imports JALBERIO.FX.Interop.PLC
Imports JALBERIO.FX.Objects.PLC
Imports Xunit

''' <summary>
''' One class: the compiler keeps its tables in module mMain, shared by every instance.
''' </summary>
Public Class PLCCompilerTests

    ' The .var lines as PLCObject.CreateVarFile writes them: directive, name, address, tabs and ";".
    Private Const VAR_TEXT As String = _
        "#defl" & vbTab & "IN1                                     FF.0" & vbTab & vbTab & ";" & vbCrLf & _
        "#defl" & vbTab & "OUT1                                    00.1" & vbTab & vbTab & ";" & vbCrLf & _
        "#defm" & vbTab & "OUTB                                    00" & vbTab & vbTab & ";" & vbCrLf & _
        "#defc" & vbTab & "K                                       1A" & vbTab & vbTab & ";" & vbCrLf

    Private Shared Function WriteFile(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "plc_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, name)
        System.IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf)
        Return file
    End Function

    Private Shared Function Src(ByVal ParamArray lines() As String) As String
        Return WriteFile("test.src", lines)
    End Function

    Private Shared Function Var() As String
        Return WriteFile("test.var", VAR_TEXT)
    End Function

    ''' <summary>
    ''' The COM host's path: compile to hex, ask the debug lines, then a program with a wrong line.
    ''' </summary>
    <Fact>
    Public Sub Interop_CompilesToHex_GivesDebugLines_AndReportsWrongLine()
        Dim plc As New PLCCompilerInterop
        Dim srcFile As String = Src( _
            ";test program", _
            "START" & vbTab & "LOAD" & vbTab & "IN1", _
            vbTab & "AND_NOT" & vbTab & "1A.3", _
            vbTab & "JMPT" & vbTab & "SKIP", _
            vbTab & "GETC" & vbTab & "K", _
            "SKIP", _
            vbTab & "PUTD" & vbTab & "OUTB", _
            vbTab & "END" & vbTab & "START")
        Dim hex As String = Nothing

        Assert.Equal(0, plc.Compile1(srcFile, Var(), hex))
        Assert.Equal("10FF" & "2B1A" & "7002" & "301A" & "4000" & "4800", hex)
        Assert.Equal(0, plc.Errors.Count)

        Assert.Equal(0, plc.GenerateDebugInfo3(srcFile))
        Dim pairs As New List(Of String)
        For Each l As DbgInfoLine In plc.DbgInfoLines
            pairs.Add(l.Index & ":" & l.UsedIndex)
        Next
        Assert.Equal(New String() {"2:0", "3:1", "4:2", "5:3", "7:4", "8:5"}, pairs.ToArray())

        Dim badSrc As String = Src(vbTab & "LOAD" & vbTab & "IN1", vbTab & "NOP", vbTab & "FOO" & vbTab & "IN1")
        Assert.Equal(1, plc.Compile1(badSrc, Var(), hex))
        Dim er As PlcError = plc.Errors.ItemByIndex(0)
        Assert.Equal(2, er.ErrorLine)
        Assert.Equal(6, er.ErrorCode)       ' eERR_SRC_INVALID_INSTR
        Assert.Equal(2, er.ErrorCategory)   ' eERR_CAT_SRC
        Assert.Equal("FOO", er.ErrorAdvancedInfo)
    End Sub

    ''' <summary>
    ''' Operands wider than their field: relative jumps clamp at 511, absolute targets keep 9 bits,
    ''' the bit number keeps 3 bits; a backward jump sets bit 10.
    ''' </summary>
    <Theory>
    <InlineData(vbTab & "JMPT" & vbTab & "7FF", "71FF")>
    <InlineData(vbTab & "END" & vbTab & "3FF", "49FF")>
    <InlineData(vbTab & "LOAD" & vbTab & "05.9", "1105")>
    <InlineData("BACK" & vbTab & "NOT" & vbCrLf & vbTab & "ORB" & vbCrLf & vbTab & "JMPT" & vbTab & "BACK", "08006800" & "7402")>
    Public Sub OperandRanges(ByVal program As String, ByVal expected As String)
        Dim hex As String = Nothing
        Dim c As New Compiler

        Assert.Equal(0, c.Compile1(Src(program), Var(), hex))
        Assert.Equal(expected, hex)
    End Sub

    ''' <summary>
    ''' A reference to something undefined is reported with its line and name, and no code is kept.
    ''' </summary>
    <Theory>
    <InlineData(vbTab & "LOAD" & vbTab & "NOPE", 9)>
    <InlineData(vbTab & "GETD" & vbTab & "NOPE", 11)>
    <InlineData(vbTab & "END" & vbTab & "NOPE", 10)>
    <InlineData(vbTab & "LOAD", 13)>
    Public Sub UndefinedReferences(ByVal wrongLine As String, ByVal code As Integer)
        Dim hex As String = Nothing
        Dim c As New Compiler

        Assert.Equal(1, c.Compile1(Src(";x", wrongLine, vbTab & "NOP"), Var(), hex))
        Assert.Equal(code, c.Errors(0).ErrorCode)
        Assert.Equal(1, c.Errors(0).ErrorLine)
    End Sub

    <Fact>
    Public Sub ProgramLongerThanMaxLines_IsRejected()
        Dim hex As String = Nothing
        Dim c As New Compiler
        Dim lines(512) As String
        For i As Integer = 0 To 512
            lines(i) = vbTab & "NOP"
        Next

        Assert.Equal(1, c.Compile1(Src(lines), Var(), hex))
        Assert.Equal(7, c.Errors(0).ErrorCode)   ' eERR_SRC_TOO_MANY_LINES
        Assert.Equal(512, c.Errors(0).ErrorLine)
    End Sub

    ''' <summary>
    ''' The COM host's path with its own variables (FxBuilderHost's plc verb): added one by one, they serve Compile3;
    ''' a bad address or a second definition is refused.
    ''' </summary>
    <Fact>
    Public Sub AddedVariables_ServeCompile3()
        Dim hex As String = Nothing
        Dim c As New PLCCompilerInterop

        c.ClearAllVariables()
        Assert.True(c.AddLogicVariable("in2", &H10, 7))
        Assert.True(c.AddMemoryVariable("w", &HFF))
        Assert.False(c.AddLogicVariable("IN2", 1, 0))
        Assert.Equal(15, c.Errors.ItemByIndex(0).ErrorCode)  ' eERR_LOGIC_VAR_ADDING
        Assert.False(c.AddLogicVariable("X", &H100, 0))
        Assert.False(c.AddLogicVariable("X", 0, 8))
        Assert.False(c.AddMemoryVariable("Y", 256))
        Assert.Equal(16, c.Errors.ItemByIndex(0).ErrorCode)  ' eERR_MEMORY_VAR_ADDING

        Assert.Equal(0, c.Compile3(Src(vbTab & "OR" & vbTab & "IN2", vbTab & "PUTD" & vbTab & "W"), hex))
        Assert.Equal("6710" & "40FF", hex)
    End Sub

End Class
