' Base for PLC program objects: keeps the program source as a hex-encoded string, writes it and a
' generated variable definition file to disk, and passes both files to the PLC Compiler. Source
' text and PLC type arrive through Friend setters and internal variables through LoadIntVars, and
' CreateVarFile reads Inputs, Outputs and those variables when it runs, so they must be loaded
' first. Each CompileCode overload writes the .src file, then the .var file, then creates a new
' Compiler and calls Compile1 with both paths. The overload without a path first empties or
' creates a Simulator PLC folder beside the executing assembly and works there.
Imports System.Text
Imports System.IO
Imports System.Reflection
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.FX.Objects.PLC

Namespace JALBERIO.FX.Objects
    <Serializable()> _
    Public Class PLCObject
        Inherits NativeObject

#Region " Variables "

        Const DIM_CDB_PLC_CDB_SIZE As Integer = 2
        Const DIM_CDB_PLC_DDB_SIZE As Integer = 2
        Const DIM_CDB_PLC_HEADER As Integer = 7
        Const MAX_ADDRESS As Byte = &HFFS
        ''' <summary>
        ''' Directive prefixes starting each .var line: #defl for input and output bits, #defm for
        ''' whole outputs, #defc for constants and bitfield bytes, #defi for internal bits, #defb
        ''' for internal bytes.
        ''' </summary>
        Const DEFL_EXT_VAR As String = "#defl"
        Const DEFM_EXT_VAR As String = "#defm"
        Const DEFC As String = "#defc"
        Const DEFI As String = "#defi"
        Const DEFB As String = "#defb"

        ''' <summary>
        ''' Column width handed to NormalizeLineLength so the address part of shorter definition
        ''' lines starts in the same column.
        ''' </summary>
        Const START_VAR_CHAR As Integer = 45

        Const TEST_PLC_PATH As String = "C:\Progetti\PLCCompiler\Test"

        Private mePLCType As ePLCType
        Private moPLCIntVars As PLCIntVars
        Private msSrcCode As String
        Private moCompiler As JALBERIO.FX.Objects.PLC.Compiler
        Private meOptimized As eOptimizedCode
#End Region

#Region " NEW "
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal name As String, ByVal description As String, ByVal swID As String, ByVal category As String, ByVal fwID As Short)
            MyBase.New(name, description, swID, category, fwID)
        End Sub
        Public Sub New(ByVal name As String, ByVal description As String, ByVal icon As Drawing.Icon, ByVal swID As String, ByVal category As String, ByVal fwID As Short)
            MyBase.New(name, description, icon, swID, category, fwID)

        End Sub
        Public Sub New(ByVal Name As String, _
                      ByVal Description As String, _
                      ByVal Icon As System.Drawing.Icon, _
                      ByVal SwID As String, _
                      ByVal Category As String, _
                      ByVal FWDimension As JALBERIO.FX.Common.FwDimension, _
                      ByVal FwID As Short)

            MyBase.New(Name, Description, Icon, SwID, Category, FWDimension, FwID)

        End Sub

#End Region


#Region " Properties and Methods"

        ''' <summary>
        ''' Must be called before CreateVarFile for internal variables to be written; without it
        ''' that section is skipped.
        ''' </summary>
        Friend Sub LoadIntVars(ByVal PLCIntVars As PLCIntVars)
            moPLCIntVars = PLCIntVars
        End Sub

        Public ReadOnly Property SrcCode() As String
            Get
                Return msSrcCode
            End Get
        End Property

        Public ReadOnly Property PLCType() As ePLCType
            Get
                Return mePLCType
            End Get
        End Property

        ReadOnly Property Optimized() As eOptimizedCode
            Get
                Return eOptimizedCode.Not_Optimized
            End Get
        End Property

        Friend Sub SetSrcCode(ByVal srcCode As String)
            msSrcCode = srcCode
        End Sub
        Friend Sub SetPLCType(ByVal plcType As ePLCType)
            mePLCType = plcType
        End Sub

        Public ReadOnly Property PLCIntVars() As PLCIntVars
            Get
                Return moPLCIntVars
            End Get
        End Property

        ''' <summary>
        ''' Turns SrcCode back into text two hex digits at a time, each pair becoming one character:
        ''' "41" gives code 65, "A". An empty or Nothing SrcCode yields an empty string.
        ''' </summary>
        Public Function GetSourceFile() As String
            Dim decodedCode As New StringBuilder
            Dim i As Integer
            Dim res As String

            For i = 0 To Len(SrcCode) - 1 Step 2
                decodedCode.Append(Chr(Val("&H" & Mid(SrcCode, i + 1, 2))))
            Next

            res = decodedCode.ToString()
            Return res
        End Function


        ''' <summary>
        ''' Compiles into a caller-chosen folder, overwriting files with the same key-derived names;
        ''' the numeric result of Compile1 is not looked at, and the string passed as its third
        ''' argument is returned.
        ''' </summary>
        Public Overridable Function CompileCode(ByVal compType As eCompileType, ByVal path As String) As String
            Dim srcFile As String
            Dim varFile As String
            Dim errString As String = Nothing
            Dim resCode As Integer

            srcFile = pCreateSourceFile(SrcCode, path)
            varFile = CreateVarFile(path)
            moCompiler = New JALBERIO.FX.Objects.PLC.Compiler

            resCode = moCompiler.Compile1(srcFile, varFile, errString)
            Return errString

        End Function

        ''' <summary>
        ''' A positive result from Compile1 is used as the number of Errors entries to read; they
        ''' are joined one per line as "info: description" and shown in a blocking critical message
        ''' box before the footer string is returned.
        ''' </summary>
        Public Overridable Function CompileCode(ByVal compType As eCompileType) As String
            Dim srcFile As String
            Dim varFile As String
            Dim resCode As Integer
            Dim path As String
            Dim errCode As String = Nothing
            Dim errFooter As String = Nothing
            Dim errDescription As String = Nothing

            ' Runs before the files are written, because it deletes every file in the folder and
            ' would otherwise remove them.
            path = pGetPLCPath()
            srcFile = pCreateSourceFile(SrcCode, path)
            varFile = CreateVarFile(path)
            moCompiler = New JALBERIO.FX.Objects.PLC.Compiler

            resCode = moCompiler.Compile1(srcFile, varFile, errFooter)

            If resCode > 0 Then
                Dim i As Integer

                For i = 0 To resCode - 1
                    errDescription += moCompiler.Errors(i).ErrorAdvancedInfo & ": " & moCompiler.Errors(i).ErrorDescription & vbCr
                Next
                MsgBox(errDescription, MsgBoxStyle.Critical)
            End If

            Return errFooter

        End Function

        Public Overrides Function Export() As String
            Return "Ops"
        End Function

        ''' <summary>
        ''' Cuts the assembly location after its last backslash and appends Simulator PLC. An
        ''' existing folder has its files deleted, though subfolders stay; a missing one is created.
        ''' Either way the full path is returned.
        ''' </summary>
        Protected Function pGetPLCPath() As String
            Dim i, iChar As Integer
            Dim PLCSimulatorPath As String
            Dim dir As DirectoryInfo
            Dim file As FileInfo()

            iChar = [Assembly].GetExecutingAssembly.Location.LastIndexOf("\")
            PLCSimulatorPath = Left([Assembly].GetExecutingAssembly.Location, iChar + 1) & "Simulator PLC"

            dir = New DirectoryInfo(PLCSimulatorPath)

            If dir.Exists Then
                'delete all files in the directory
                file = dir.GetFiles()
                For i = 0 To file.GetLength(0) - 1
                    file(i).Delete()
                Next i
                Return dir.FullName
            Else
                dir.Create()
                Return dir.FullName
            End If

        End Function

        Private Sub pSetValue(ByVal att As Attribute, ByVal numItems As Byte)

        End Sub

        ''' <summary>
        ''' Header plus three per input plus the size field: 4 inputs give 7 + 12 + 2 = 21.
        ''' </summary>
        Private Function pCalculateCDBSize(ByVal numInps As Byte) As Integer
            Dim cdbSize As Integer

            cdbSize = DIM_CDB_PLC_HEADER + (numInps * 3) + DIM_CDB_PLC_CDB_SIZE

            Return cdbSize

        End Function

        ''' <summary>
        ''' Decodes the hex source as GetSourceFile does and writes it to the key-named .src file in
        ''' filePath, overwriting any existing file. Backslashes in the key become "-" and slashes
        ''' become "_", so the key stays a single file name. Returns the full path written.
        ''' </summary>
        Private Function pCreateSourceFile(ByVal hexSrcCode As String, ByVal filePath As String) As String
            Dim srcCode As New StringBuilder
            Dim srcName As String
            Dim srcPath As String
            Dim fileKey As String
            Dim sw As StreamWriter
            Dim i As Integer

            For i = 0 To Len(hexSrcCode) - 1 Step 2
                srcCode.Append(Chr(Val("&H" & Mid(hexSrcCode, i + 1, 2))))
            Next

            srcName = srcCode.ToString
            fileKey = MyBase.Key.Replace("\", "-").Replace("/", "_")
            srcPath = Path.Combine(filePath, fileKey & ".src")
            sw = New StreamWriter(srcPath)
            sw.Write(srcName)
            sw.Close()

            Return srcPath

        End Function

        ''' <summary>
        ''' Writes input definitions first (last input first), then output definitions, then
        ''' internal variables. Internal variables start at the byte after the last output address
        ''' written, or at 1 when no output is written.
        ''' </summary>
        Friend Function CreateVarFile(ByVal filePath As String) As String
            Dim tmpByte(0) As Byte
            Dim mainBit As Boolean = False
            Dim tmpGroupVarStr As String
            Dim newByteHex As String

            ' Same key-to-name mapping as pCreateSourceFile, so the .src and .var files share a
            ' base name.
            Dim fileKey As String = MyBase.Key.Replace("\", "-").Replace("/", "_")
            Dim varFile As String = Path.Combine(filePath, fileKey & ".var")

            Dim sw As StreamWriter
            Dim iOutByte As Integer = 0

            sw = New StreamWriter(varFile)
            Try
                ' Inputs are walked from the last index down. A typed input takes the bitwise
                ' complement of a running counter as its address byte, so counter 0 gives FF and 1
                ' gives FE. Each non-empty bit becomes a #defl line with the upper-cased name and
                ' address.bitIndex.
                For i As Integer = Inputs.Count - 1 To 0 Step -1
                    Dim tmpInput As PLCInput = CType(Me.Inputs(i), PLCInput)

                    If Not tmpInput.Type Is Nothing Then
                        tmpByte(0) = Not CByte(iOutByte)
                        newByteHex = ExportManager.ByteToHex(tmpByte)
                        ' j counts every slot, Nothing ones included, so a bit keeps its position
                        ' even when earlier slots are empty.
                        Dim j As Integer = 0
                        mainBit = True
                        For Each groupVar As PLCBit In tmpInput.Bits
                            If Not groupVar Is Nothing Then
                                tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFL_EXT_VAR, vbTab, groupVar.Name.ToUpper), START_VAR_CHAR)
                                tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}{5}{6}", tmpGroupVarStr, newByteHex, ".", CType(j, String), vbTab, vbTab, ";")
                                sw.WriteLine(tmpGroupVarStr)
                            End If
                            j += 1
                        Next
                    End If
                    ' mainBit is never reset in this loop, so once a typed input is seen, every
                    ' later input advances the counter, typed or not. With three inputs where only
                    ' 2 and 0 are typed, index 2 gets FF, index 1 moves the counter to 2, and
                    ' index 0 gets FD.
                    If mainBit Then iOutByte += 1
                Next
                tmpByte(0) = 0
                ' A connected, typed output gets a #defm line using its own index as address, then
                ' a #defl line per non-empty bit as index.bit. Other outputs write nothing but
                ' still use up their index, so addresses can skip numbers.
                For outNum As Integer = 0 To Outputs.Count - 1
                    Dim tmpOutput As PLCOutput = CType(Me.Outputs(outNum), PLCOutput)
                    If Not tmpOutput.ConnectionType = PLC_Connection_Type.Is_Not_Connected Then
                        If Not tmpOutput.Type Is Nothing Then
                            tmpByte(0) = CType(outNum, Byte)
                            newByteHex = ExportManager.ByteToHex1(tmpByte)
                            tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFM_EXT_VAR, vbTab, tmpOutput.Name), START_VAR_CHAR)
                            tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}", tmpGroupVarStr, newByteHex, vbTab, vbTab, ";")
                            sw.WriteLine(tmpGroupVarStr)
                            Dim j As Integer = 0
                            If Not tmpOutput.Bits Is Nothing Then
                                For Each groupVar As PLCBit In tmpOutput.Bits
                                    If Not groupVar Is Nothing Then
                                        tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFL_EXT_VAR, vbTab, groupVar.Name), START_VAR_CHAR)
                                        tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}{5}{6}", tmpGroupVarStr, newByteHex, ".", CType(j, String), vbTab, vbTab, ";")
                                        sw.WriteLine(tmpGroupVarStr)
                                    End If
                                    j += 1
                                Next
                            End If
                        End If
                    End If
                Next
                mainBit = False
                ' tmpByte(0) holds the last output index written, or 0 if no output was written. If it
                ' holds 255, iOutByte becomes 256 and the first BIT, BITFIELD or WRD variable throws
                ' OverflowException on the Byte conversion.
                iOutByte = tmpByte(0) + 1

                If Not moPLCIntVars Is Nothing Then

                    ' A constant is written with its value in hex and sets mainBit, so it takes no
                    ' address. Every other variable advances iOutByte by one, including a type
                    ' with no case below. Example: with last output index 2 the base is 3, and
                    ' Bit, Constant, Byte get 3.0, no address, then 4.
                    For Each tmpPLCIntVar As PLCIntVar In moPLCIntVars
                        Select Case tmpPLCIntVar.IntVarType

                            Case eIntVarType.Int_Constant
                                mainBit = True
                                tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFC, vbTab, tmpPLCIntVar.Name), START_VAR_CHAR)
                                tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}", tmpGroupVarStr, Hex(CType(tmpPLCIntVar, PLCIntConstVar).Value), vbTab, vbTab, ";")
                                sw.WriteLine(tmpGroupVarStr)

                            Case eIntVarType.Int_Bit
                                tmpByte(0) = CType(iOutByte, Byte)
                                newByteHex = ExportManager.ByteToHex1(tmpByte)
                                tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFI, vbTab, tmpPLCIntVar.Name), START_VAR_CHAR)
                                tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}{5}{6}", tmpGroupVarStr, newByteHex, ".", CType(0, String), vbTab, vbTab, ";")
                                sw.WriteLine(tmpGroupVarStr)

                            ' A bitfield takes one byte: a #defc line for the whole byte, then a
                            ' #defi line per non-empty bit at byte.bitIndex, with empty slots
                            ' keeping their positions.
                            Case eIntVarType.Int_Bitfield
                                tmpByte(0) = CType(iOutByte, Byte)
                                newByteHex = ExportManager.ByteToHex1(tmpByte)
                                tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFC, vbTab, tmpPLCIntVar.Name), START_VAR_CHAR)
                                tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}", tmpGroupVarStr, newByteHex, vbTab, vbTab, ";")
                                sw.WriteLine(tmpGroupVarStr)

                                Dim j As Integer = 0
                                For Each groupVar As PLCBit In CType(tmpPLCIntVar, PLCIntBitfieldVar).Bits
                                    If Not groupVar Is Nothing Then
                                        tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFI, vbTab, groupVar.Name), START_VAR_CHAR)
                                        tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}{5}{6}", tmpGroupVarStr, newByteHex, ".", CType(j, String), vbTab, vbTab, ";")
                                        sw.WriteLine(tmpGroupVarStr)
                                    End If
                                    j += 1
                                Next


                            Case eIntVarType.Int_Byte
                                tmpByte(0) = CType(iOutByte, Byte)
                                newByteHex = ExportManager.ByteToHex1(tmpByte)
                                tmpGroupVarStr = NormalizeLineLength(String.Format("{0}{1}{2}", DEFB, vbTab, tmpPLCIntVar.Name), START_VAR_CHAR)
                                tmpGroupVarStr = String.Format("{0}{1}{2}{3}{4}", tmpGroupVarStr, newByteHex, vbTab, vbTab, ";")
                                sw.WriteLine(tmpGroupVarStr)

                        End Select

                        If Not mainBit Then iOutByte += 1
                        ' Cleared so a constant's flag skips only its own increment.
                        mainBit = False
                    Next
                End If

            Finally
                ' Closing in Finally releases the file even if a conversion above throws, leaving
                ' a partial .var file on disk.
                sw.Close()
            End Try

            Return varFile


        End Function

        ''' <summary>
        ''' The loop runs from the current length to numChar inclusive, so a line numChar - length +
        ''' 1 short of that gets that many spaces. A 40-character line with numChar 45 gets 6 spaces
        ''' and ends up 46 long, while lines of numChar or more come back unchanged.
        ''' </summary>
        Function NormalizeLineLength(ByVal line As String, ByVal numChar As Integer) As String
            Dim lineSize As Integer
            Dim i As Integer

            lineSize = Len(line)

            If lineSize < numChar Then
                For i = lineSize To numChar
                    line += " "
                Next
            End If

            Return line
        End Function

#End Region


    End Class
End Namespace
