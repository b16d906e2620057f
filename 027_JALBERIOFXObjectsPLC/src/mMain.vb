''' <summary>
''' Compiles a line-oriented PLC source file into a string of 16-bit words, each written as four hex
''' digits, or builds a table pairing source lines with code positions. Each public entry point
''' clears plcErrors and checks that plcInstrs is available. Where variables are used, it runs
''' LoadVariables before LoadPLCLines, because the source checks look operand names up in
''' logicVariables and memoryVariables. LoadPLCLines fills plcLns and gives every code-producing
''' line its zero-based code position, which GenerateHexCode and the debug generators read back.
''' Problems are recorded in plcErrors rather than raised to callers, and the entry points return
''' that count, so zero means success.
''' </summary>
Module mMain

	Public Const MAX_LVARs As Long = 2048
	''' <summary>
	''' Hex4digit also divides by this value to split a number into its high and low bytes, so
	''' changing it changes that function's output.
	''' </summary>
	Public Const MAX_MVARs As Long = 256
	''' <summary>
	''' The division gives 512. LoadPLCLines rejects code lines past this count, so code positions
	''' run 0 to 511, which fits the nine-bit field that GenerateHexCode masks with &amp;H1FF.
	''' </summary>
	Public Const MAX_LINEs As Long = 2048 / 4

	Enum ePLC_ADDR_TYPEs
		ePLC_AN
		ePLC_AI
		ePLC_AL
		ePLC_ALB
		ePLC_AD
		ePLC_AR
	End Enum
    Enum ePLC_ERRORs_CATEGORIEs
        eERR_CAT_NONE = -1
        eERR_CAT_VAR = 1
        eERR_CAT_SRC
        eERR_CAT_GENERAL
    End Enum
    ''' <summary>
    ''' eERR_NONE is -1. The other codes start at 1 and each takes the next integer, so inserting a
    ''' member renumbers every member after it.
    ''' </summary>
    Enum ePLC_ERRORs
        eERR_NONE = -1
        eERR_VAR_NAME_FORMAT = 1
        eERR_VAR_ADDR_FORMAT
        eERR_SRC_LABEL_FORMAT
        eERR_SRC_MULTIPLE_LABEL
        eERR_SRC_INSTR_FORMAT
        eERR_SRC_INVALID_INSTR
        eERR_SRC_TOO_MANY_LINES
        eERR_SRC_OPERATOR_FORMAT
        eERR_SRC_INVALID_LVAR_REF
        eERR_SRC_INVALID_LBL_REF
        eERR_SRC_INVALID_MVAR_REF
        eERR_FILE
        eERR_OTHER
        eERR_PLC_INSTRUCTIONS_SET
        eERR_LOGIC_VAR_ADDING
        eERR_MEMORY_VAR_ADDING
    End Enum

	'/ Global definitions
	'/-------------------

    Public plcInstrs As PlcInstructions
    ''' <summary>
    ''' One record per accepted source line, including blank and comment lines, keyed by the
    ''' zero-based source line index and searchable by label.
    ''' </summary>
    Public plcLns As PLCLines
    ''' <summary>
    ''' Filled by LoadVariables with names stored upper-case. LoadPLCLines and GenerateHexCode look
    ''' names up with ToUpper, so operand names are matched without regard to case.
    ''' </summary>
    Public logicVariables As PlcVariables
    Public memoryVariables As PlcVariables
	Public plcErrors As PLCCompilerErrors
	Public dbgInfoLines As DebugInfoLines

    ''' <summary>
    ''' Reads the variable definition file and rebuilds both variable collections from its "#def"
    ''' lines, ignoring every other line. Format errors are recorded and reading continues, so one
    ''' pass reports all of them; the result is False if any error was recorded.
    ''' </summary>
    Private Function LoadVariables(ByVal varFile As String) As Boolean
        Dim f As Integer
        Dim l As Integer
        Dim sMVarAddr As String
        Dim sVarLine As String
        Dim sVarName As String
        Dim n As Integer
        Dim [cType] As Char
        Dim rdVar As System.IO.StreamReader = Nothing
        Dim pB As Integer
        Dim ok As Boolean
        Dim e As PLCCompilerError
        Dim v As PlcVariable

        sVarName = ""
        sMVarAddr = 0

        ok = True

        ' Clearing first means a reload never keeps definitions from an earlier file.
        logicVariables.Clear()
        memoryVariables.Clear()

        Try
            rdVar = System.IO.File.OpenText(varFile)
        Catch ex As Exception
            e = plcErrors.Create(0, ePLC_ERRORs.eERR_FILE)
            e.Advanced = ex.Message
            If Not rdVar Is Nothing Then rdVar.Close()
            Return False
        End Try
        Try
            '/ look for #def
            pB = 0
            ' pB counts every line read, not only "#def" lines, so error positions are zero-based
            ' line numbers in the file.
            Do While rdVar.Peek <> -1
                sVarLine = rdVar.ReadLine()
                If sVarLine.StartsWith("#def") Then
                    ' The character right after "#def" selects the collection, and the rest of the
                    ' line is taken from the sixth character up to, but not including, the final
                    ' character.
                    [cType] = Mid(sVarLine, 5, 1)
                    sVarLine = Mid(sVarLine, 6, Len(sVarLine) - 6)
                    sVarLine = sVarLine.Trim

                    '/ variable name
                    n = strwdx(1, 1, sVarLine, sVarName)
                    If Not (n = 1) Then
                        e = plcErrors.Create(pB, ePLC_ERRORs.eERR_VAR_NAME_FORMAT)
                        e.Advanced = sVarName
                        ok = False
                    End If

                    '/ variable address
                    n = strwdx(2, 1, sVarLine, sMVarAddr)
                    If Not (n = 1) Then
                        e = plcErrors.Create(pB, ePLC_ERRORs.eERR_VAR_ADDR_FORMAT)
                        e.Advanced = sMVarAddr
                        ok = False
                    End If

                    '/ Create the variable
                    Select Case UCase([cType])
                        ' Logic addresses are "index.bit" in hex, e.g. "1A.3" gives index 26 and
                        ' bit 3. With no dot, ParseString returns an empty field and the "&H"
                        ' conversion throws, which ends loading in the outer Catch.
                        Case "I", "L"
                            f = "&H" & ParseString(sMVarAddr, 0, ".")
                            l = "&H" & ParseString(sMVarAddr, 1, ".")

                            v = logicVariables.Create((sVarName.ToUpper))
                            v.index = f
                            v.bit = l
                        ' Memory addresses are a single hex number, e.g. "3F" gives index 63. Type
                        ' letters other than I, L, B, C and M create no variable and raise no
                        ' error.
                        Case "B", "C", "M"
                            f = "&H" & sMVarAddr

                            v = memoryVariables.Create((sVarName.ToUpper))
                            v.index = f

                    End Select
                End If
                pB += 1
            Loop

            '/ close the file 
            rdVar.Close()
            ' Returned only after the whole file has been read, so every format error is already
            ' in plcErrors.
            Return ok
        Catch ex As Exception
            ' An exception stops the read, so lines after the failing one are not loaded.
            e = plcErrors.Create(pB, ePLC_ERRORs.eERR_OTHER)
            e.Advanced = ex.Message
            rdVar.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Parses the source file line by line into plcLns. It validates labels, instruction names, the
    ''' line limit, and variable operands against the collections LoadVariables filled. Erroneous
    ''' lines are reported but not stored, and parsing continues so one pass reports every error.
    ''' The result is False if any error was recorded.
    ''' </summary>
    Private Function LoadPLCLines(ByVal srcFile As String) As Boolean
        Dim f As Integer
        Dim idx As Integer
        Dim l As String
        Dim rdSrc As System.IO.StreamReader = Nothing
        Dim m As PLCLine = Nothing
        Dim uid As Integer
        Dim t As String
        Dim i As String
        Dim o As String
        Dim st As Integer
        Dim bln As Boolean
        Dim ln As Boolean
        Dim err As PLCCompilerError
        Dim ok As Boolean
        Dim instr As PlcInstruction
        Dim var As PlcVariable

        ok = True

        plcLns.Clear()

        '/ iniit pointer on program
        Try
            rdSrc = System.IO.File.OpenText(srcFile)
        Catch ex As Exception
            err = plcErrors.Create(0, ePLC_ERRORs.eERR_FILE)
            err.Advanced = ex.Message
            If Not rdSrc Is Nothing Then rdSrc.Close()
            Return False
        End Try

        Try
            idx = 0
            uid = 0

            '/ Move next to load lines of a PLC source file
            '/---------------------------------------------
            Do While rdSrc.Peek <> -1
                '/ read the next record
                t = ""
                i = ""
                l = ""
                ' ln decides whether the line is stored at all, and bln whether it produces a code
                ' word. Blank, comment and label-only lines are stored with bln False, so plcLns
                ' keeps one record per error-free source line.
                ln = True
                ' f is the 1-based word index passed to strwdx. After any label is cut off, the
                ' instruction is always word 1 and the operator word 2.
                f = 1
                o = rdSrc.ReadLine()

                ' An empty line skips all parsing but is still stored as unused.
                If Len(o) > 0 Then

                    If o.StartsWith("#") Or o.StartsWith(";") Then
                        bln = False
                    ElseIf o.Trim.StartsWith("#") Or o.Trim.StartsWith(";") Then
                        bln = False
                    Else
                        bln = True

                        '/ read the label
                        If Not (o.StartsWith(vbTab) Or o.StartsWith(" ") Or o.StartsWith("9")) Then
                            ' A line that does not begin with a tab, a space or "9" carries a
                            ' label as its first word.
                            st = strwdx(f, 1, o, t)
                            If Not (st = 1) Then
                                ln = False
                                ok = False
                                err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_LABEL_FORMAT)
                                err.Advanced = t
                            End If

                            '/ check if the label is not duplicated
                            m = plcLns.ItemByLabel(t)
                            ' ItemByLabel searches only lines stored so far, so the second
                            ' occurrence of a label is the one reported.
                            If Not (m Is Nothing) Then
                                ln = False
                                ok = False
                                err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_MULTIPLE_LABEL)
                                err.Advanced = t
                            End If

                            '/ ignore the comments
                            o = Mid(o, Len(t) + 1)
                            ' The label text has just been cut from the front, e.g. "LOOP  LD X1"
                            ' leaves "  LD X1". A trailing comment makes the labelled line unused.
                            If o.Trim.StartsWith("#") Or o.Trim.StartsWith(";") Then
                                bln = False
                                o = ""
                            End If

                        End If

                        ' A label with nothing after it is stored unused. Because it still
                        ' receives the current uid, it resolves to the next code line.
                        If Not (Len(o) = 0) Then
                            '/ read the instruction
                            st = strwdx(f, 1, o, i)
                            f += 1
                            If Not (st = 1) Then
                                ln = False
                                ok = False
                                err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_INSTR_FORMAT)
                                err.Advanced = i
                            End If

                            ' A line holding only separators yields an empty instruction and is
                            ' treated as unused.
                            If Len(i) = 0 Then
                                bln = False
                            Else

                                If Not i.StartsWith(";") Then
                                    '/ check the instruction validity
                                    instr = plcInstrs.Item(i)
                                    If (instr Is Nothing) Then
                                        ln = False
                                        ok = False
                                        err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_INVALID_INSTR)
                                        err.Advanced = i
                                    Else

                                        '/ check the number of authorized lines
                                        If uid >= MAX_LINEs Then
                                            ' Reached when MAX_LINEs code lines have already been
                                            ' accepted. Later instruction lines each add the same
                                            ' error.
                                            ln = False
                                            ok = False
                                            plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_TOO_MANY_LINES)
                                        Else

                                            '/ read the operator if any
                                            Select Case instr.Type
                                                ' Output-L instructions take no operand, so l stays
                                                ' empty and the encoded operand is 0.
                                                Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_L_INSTR
                                                Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR
                                                    st = strwdx(f, 1, o, l)
                                                    f += 1
                                                    If Not (st = 1) Then
                                                        ln = False
                                                        ok = False
                                                        err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_OPERATOR_FORMAT)
                                                        err.Advanced = l
                                                    End If
                                                    ' A leading digit marks a literal "index.bit"
                                                    ' address, which is decoded later. Anything else
                                                    ' must name a logic variable. An instruction with no
                                                    ' operand leaves l empty, so l(0) throws and loading
                                                    ' ends in the Catch with eERR_OTHER.
                                                    If Not IsNumeric(l(0)) Then
                                                        '/ Ensure that the Variable exist
                                                        var = logicVariables.Item(l.ToUpper())
                                                        If (var Is Nothing) Then
                                                            ln = False
                                                            ok = False
                                                            err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_INVALID_LVAR_REF)
                                                            err.Advanced = l
                                                        End If
                                                    End If
                                                ' Label operands are not checked here.
                                                ' GenerateHexCode resolves them once all labels,
                                                ' including later ones, are known.
                                                Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_M_INSTR
                                                    st = strwdx(f, 1, o, l)
                                                    f += 1
                                                    If Not (st = 1) Then
                                                        ln = False
                                                        ok = False
                                                        err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_OPERATOR_FORMAT)
                                                        err.Advanced = l
                                                    End If
                                                ' Input operands may be a hex offset or a label.
                                                ' Both are resolved only in GenerateHexCode.
                                                Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_INPUT_INSTR
                                                    st = strwdx(f, 1, o, l)
                                                    f += 1
                                                    If Not (st = 1) Then
                                                        ln = False
                                                        ok = False
                                                        err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_OPERATOR_FORMAT)
                                                        err.Advanced = l
                                                    End If

                                                ' For these two types, a named operand must exist in
                                                ' memoryVariables rather than logicVariables.
                                                Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_CALL_INSTR, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_GOTO_INSTR
                                                    st = strwdx(f, 1, o, l)
                                                    f += 1
                                                    If Not (st = 1) Then
                                                        ln = False
                                                        ok = False
                                                        err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_OPERATOR_FORMAT)
                                                        err.Advanced = l
                                                    End If
                                                    If Not IsNumeric(l(0)) Then
                                                        '/ Ensure that the Variable exist
                                                        var = memoryVariables.Item(l.ToUpper())
                                                        If (var Is Nothing) Then
                                                            ln = False
                                                            ok = False
                                                            err = plcErrors.Create(idx, ePLC_ERRORs.eERR_SRC_INVALID_MVAR_REF)
                                                            err.Advanced = l
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            bln = False
                        End If
                    End If
                Else
                    bln = False
                End If

                ' UsedLine is set for unused lines too. Only used lines advance uid, so UsedLine
                ' is the zero-based position of the next code word.
                If ln Then
                    m = plcLns.Create(idx)
                    With m
                        .Label = t
                        .Instruction = i
                        .Operator = l
                        .Used = bln
                        .UsedLine = uid
                        If bln Then
                            uid += 1
                        End If
                    End With
                End If

                ' idx advances for every line read, so record keys and error positions are
                ' zero-based source line numbers.
                idx += 1
            Loop

            '/ close the file 
            rdSrc.Close()
            ' Returned only after the whole file has been read, so every error found is already in
            ' plcErrors.
            Return ok
        Catch ex As Exception
            err = plcErrors.Create(idx, ePLC_ERRORs.eERR_OTHER)
            err.Advanced = ex.Message
            rdSrc.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Encodes each used line of plcLns as one 16-bit word: instruction code in bits 11-15 and
    ''' operand in bits 0-10. Each word is appended to strHex as four hex digits with no separator.
    ''' It stops at the first unresolved reference or exception, leaving strHex holding the words
    ''' built so far.
    ''' </summary>
    Private Function GenerateHexCode(ByRef strHex As String) As Boolean
        Dim f As Integer
        Dim l As Integer
        Dim hexCode As String
        Dim h2 As String
        Dim m As PLCLine = Nothing
        Dim z As PLCLine
        Dim p As PlcInstruction
        Dim v As PlcVariable
        Dim op As String
        Dim v3 As Long
        Dim er As PLCCompilerError
        Dim valid As Long
        Dim hx As Long
        Dim vc As Integer
        Dim vn As Integer

        Try
            strHex = ""
            '/ structure each line
            '/------------------
            For Each m In plcLns
                ' Unused lines emit nothing. Their UsedLine values already point at the following
                ' code word.
                If m.Used Then
                    '/ add the instruction code with the operator
                    '/-------------------------------------------
                    op = m.Operator
                    p = plcInstrs.Item(m.Instruction)
                    Select Case p.Type
                        Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_L_INSTR
                            valid = 0
                        Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR
                            ' A digit-led operand is a literal "index.bit" in hex, parsed the same
                            ' way as variable addresses.
                            If IsNumeric(op(0)) Then
                                f = "&H" & (ParseString(op, 0, "."))
                                l = "&H" & (ParseString(op, 1, "."))
                            Else
                                v = logicVariables.Item(op.ToUpper())
                                If Not (v Is Nothing) Then
                                    f = v.index
                                    l = v.bit
                                Else
                                    er = plcErrors.Create(m.Line, ePLC_ERRORs.eERR_SRC_INVALID_LVAR_REF)
                                    er.Advanced = op
                                    Return False
                                End If
                            End If
                            ' The bit number (0-7 after masking) goes to bits 8-10 and the index
                            ' to the low bits. For example, index &H1A with bit 3 gives &H300 +
                            ' &H1A = &H31A.
                            h2 = Hex((l And &H7) << 8)
                            hexCode = Hex(f)
                            valid = CLng("&H" & h2) + CLng("&H" & hexCode)
                        Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_M_INSTR
                            ' A digit-led operand is a hex literal. Otherwise it is a label,
                            ' replaced by the code position of its line.
                            If IsNumeric(op(0)) Then
                                f = "&H" & op
                            Else
                                z = plcLns.ItemByLabel(op)
                                If Not (z Is Nothing) Then
                                    f = z.UsedLine
                                Else
                                    er = plcErrors.Create(m.Line, ePLC_ERRORs.eERR_SRC_INVALID_LBL_REF)
                                    er.Advanced = op
                                    Return False
                                End If
                            End If
                            vc = "&H" & Hex(f)
                            vn = &H1FF
                            ' Only nine bits are kept, e.g. position 300 encodes as &H12C.
                            valid = (vc And vn)

                        Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_INPUT_INSTR
                            ' A literal offset is clamped to the range -511 to 511 before
                            ' encoding.
                            If IsNumeric(op(0)) Or (op(0) = "-") Then
                                f = "&H" & op
                                If f > 511 Then f = 511
                                If f < -511 Then f = -511
                                ' A negative value keeps its two's-complement low nine bits and
                                ' sets bit 10, e.g. -3 gives &H1FD Or &H400 = &H5FD.
                                If f < 0 Then
                                    vc = "&H" & Hex(f)
                                    vn = &H1FF
                                    valid = (vc And vn) Or 2 ^ 10
                                Else
                                    vc = "&H" & Hex(f)
                                    valid = vc
                                End If
                            Else
                                z = plcLns.ItemByLabel(op)
                                If Not (z Is Nothing) Then
                                    ' A label offset is the distance in code words, with bit 10
                                    ' set when the target lies earlier. From position 10 to a
                                    ' label at 4 this gives 6 Or &H400 = &H406, and to a label at
                                    ' 15 it gives 5.
                                    If z.UsedLine < m.UsedLine Then
                                        vc = m.UsedLine - z.UsedLine
                                        valid = vc Or 2 ^ 10
                                    Else
                                        vc = z.UsedLine - m.UsedLine
                                        valid = vc
                                    End If
                                Else
                                    er = plcErrors.Create(m.Line, ePLC_ERRORs.eERR_SRC_INVALID_LBL_REF)
                                    er.Advanced = op
                                    Return False
                                End If
                            End If

                        Case PlcInstruction.ePLC_INSTR_TYPEs.ePLC_GOTO_INSTR, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_CALL_INSTR
                            ' The operand is a hex literal or a memory variable's index. Hex4digit
                            ' clamps it to 65535, and the final mask keeps its low 11 bits.
                            If IsNumeric(op(0)) Then
                                f = "&H" & op
                            Else
                                v = memoryVariables.Item(op.ToUpper())
                                If Not (v Is Nothing) Then
                                    f = v.index
                                Else
                                    er = plcErrors.Create(m.Line, ePLC_ERRORs.eERR_SRC_INVALID_MVAR_REF)
                                    er.Advanced = op
                                    Return False
                                End If
                            End If
                            vc = "&H" & Hex(f)
                            valid = CLng("&H" & Hex4digit(vc))

                    End Select

                    '/ now generate the code 
                    hexCode = Hex(p.Code << 11)
                    ' Shifting by 11 places the instruction code above the 11-bit operand field.
                    v3 = CLng("&H" & hexCode)
                    ' Masking keeps an oversized operand from overwriting the instruction code
                    ' bits.
                    valid = valid And &H7FF    '/ (2^11)-1
                    hx = v3 Or valid
                    ' Hex4digit clamps values above &HFFFF. For example, code 2 with operand &H31A
                    ' gives &H1000 Or &H31A, written as "131A".
                    strHex += Hex4digit(hx)

                End If
            Next

            Return True

        Catch ex As Exception
            ' m is still Nothing if the failure happens before the first record is reached, and
            ' then no error is added.
            If Not m Is Nothing Then
                er = plcErrors.Create(m.Line, ePLC_ERRORs.eERR_OTHER)
                er.Advanced = ex.Message
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one text line per used record in plcLns, pairing its 1-based ordinal in plcLns with
    ''' its zero-based code position. It is only called after an error-free LoadPLCLines, so every
    ''' source line is stored and the ordinal equals the source line number.
    ''' </summary>
    Private Function GenerateDbgFile(ByVal dbgFilePath As String) As Boolean
        Dim sln As Integer = 0
        Dim dln As Integer = 0
        Dim str As String
        Dim op As String
        Dim dbgFile As System.IO.StreamWriter
        Dim m As PLCLine
        Dim er As PLCCompilerError

        Try
            dbgFile = New System.IO.StreamWriter(dbgFilePath)
            For Each m In plcLns
                ' sln counts every record, used or not, so it tracks source lines rather than code
                ' words.
                sln += 1
                If m.Used Then
                    op = CStr(sln)
                    op = op.PadLeft(3, "0"c)
                    str = op
                    op = CStr(dln)
                    op = op.PadLeft(3, "0"c)
                    str = str & "  " & op
                    dbgFile.WriteLine(str)
                    ' dln advances only for used lines, matching the UsedLine numbering that
                    ' GenerateHexCode relies on.
                    dln += 1
                End If
            Next

            dbgFile.Close()
            Return True

        Catch ex As Exception
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_FILE)
            er.Advanced = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the same source-line to code-position pairs as GenerateDbgFile, but stores them in
    ''' dbgInfoLines instead of a file.
    ''' </summary>
    Private Function GenerateDbgFile2() As Boolean
        Dim sln As Integer = 0
        Dim dln As Integer = 0
        Dim m As PLCLine
        Dim er As PLCCompilerError

        ' Cleared first, so the collection holds only the pairs from this call.
        dbgInfoLines.Clear()
        Try
            For Each m In plcLns
                sln += 1
                If m.Used Then

                    dbgInfoLines.Create(sln, dln)

                    dln += 1
                End If
            Next

            Return True

        Catch ex As Exception
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_OTHER)
            er.Advanced = ex.Message
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Compiles using the given variable file and returns the error count, with the hex text in
    ''' hexData.
    ''' </summary>
    Function plcCompile1(ByVal srcFile As String, ByVal varFile As String, ByRef hexData As String) As Integer
        Dim hexBodyOk As Boolean
        Dim varOk As Boolean
        Dim srcOk As Boolean
        Dim hexBody As String
        Dim er As PLCCompilerError

        hexBody = ""
        plcErrors.Clear()

        If Not plcInstrs.Available Then
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET)
            Return plcErrors.Count
        End If

        '/ load variables of the PLC resquested
        '/-------------------------------------
        varOk = LoadVariables(varFile)

        '/ load source codes
        '/------------------
        srcOk = LoadPLCLines(srcFile)
        ' Both loaders run before this test, so variable and source errors are reported together.
        If Not (varOk And srcOk) Then
            Return plcErrors.Count
        End If

        '/ generate the HEX code 
        '/-----------------------
        hexBodyOk = GenerateHexCode(hexBody)

        ' hexData receives whatever GenerateHexCode built even when it stopped early. Only the
        ' returned count tells the caller whether the text is complete.
        hexData = hexBody

        Return plcErrors.Count

    End Function

    ''' <summary>
    ''' Compiles like plcCompile1 but writes the hex text to hexFilePath, followed by a line
    ''' terminator.
    ''' </summary>
    Function plcCompile2(ByVal srcFile As String, ByVal varFile As String, ByVal hexFilePath As String) As Integer
        Dim hexBodyOk As Boolean
        Dim varOk As Boolean
        Dim srcOk As Boolean
        Dim hexBody As String
        Dim hexFile As System.IO.StreamWriter
        Dim er As PLCCompilerError

        hexBody = ""
        plcErrors.Clear()

        If Not plcInstrs.Available Then
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET)
            Return plcErrors.Count
        End If

        '/ load variables of the PLC resquested
        '/-------------------------------------
        varOk = LoadVariables(varFile)

        '/ load source codes
        '/------------------
        srcOk = LoadPLCLines(srcFile)
        If Not (varOk And srcOk) Then
            Return plcErrors.Count
        End If

        '/ generate the HEX code 
        '/-----------------------
        hexBodyOk = GenerateHexCode(hexBody)


        ' The file is written whether or not GenerateHexCode finished, so the returned count must
        ' be checked before the file is used.
        Try
            hexFile = New System.IO.StreamWriter(hexFilePath)
            hexFile.WriteLine(hexBody)
            hexFile.Close()
        Catch ex As Exception
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_FILE)
            er.Advanced = ex.Message
        End Try

        Return plcErrors.Count

    End Function

    ''' <summary>
    ''' Compiles without loading a variable file. Named operands are checked against logicVariables
    ''' and memoryVariables as an earlier LoadVariables call left them.
    ''' </summary>
    Function plcCompile3(ByVal srcFile As String, ByRef hexData As String) As Integer
        Dim hexBodyOk As Boolean
        Dim srcOk As Boolean
        Dim hexBody As String
        Dim er As PLCCompilerError

        hexBody = ""
        plcErrors.Clear()

        If Not plcInstrs.Available Then
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET)
            Return plcErrors.Count
        End If

        '/ load source codes
        '/------------------
        srcOk = LoadPLCLines(srcFile)
        If Not (srcOk) Then
            Return plcErrors.Count
        End If

        '/ generate the HEX code 
        '/-----------------------
        hexBodyOk = GenerateHexCode(hexBody)

        hexData = hexBody

        Return plcErrors.Count

    End Function

    ''' <summary>
    ''' Loads variables and source, then writes the debug file. Label references are resolved only
    ''' in GenerateHexCode, so a missing label is not reported by this function.
    ''' </summary>
    Function plcGenerateDebugInfo(ByVal srcFile As String, ByVal varFile As String, ByVal dbgFilePath As String) As Integer
        Dim srcOk As Boolean
        Dim varOk As Boolean
        Dim dbgOk As Boolean
        Dim er As PLCCompilerError
        plcErrors.Clear()
        If Not plcInstrs.Available Then
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET)
            Return plcErrors.Count
        End If

        '/ load variables of the PLC resquested
        '/-------------------------------------
        varOk = LoadVariables(varFile)

        '/ load source codes
        '/------------------
        srcOk = LoadPLCLines(srcFile)
        If Not (varOk And srcOk) Then
            Return plcErrors.Count
        End If

        '/ generate the debug file 
        '/--------------------------
        dbgOk = GenerateDbgFile(dbgFilePath)

        Return plcErrors.Count

    End Function

    ''' <summary>
    ''' Writes the debug file without loading variables. Named operands are checked against the
    ''' variable collections as an earlier load left them.
    ''' </summary>
    Function plcGenerateDebugInfo2(ByVal srcFile As String, ByVal dbgFilePath As String) As Integer
        Dim srcOk As Boolean
        Dim dbgOk As Boolean
        Dim er As PLCCompilerError

        plcErrors.Clear()
        If Not plcInstrs.Available Then
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET)
            Return plcErrors.Count
        End If

        '/ load source codes
        '/------------------
        srcOk = LoadPLCLines(srcFile)
        If Not (srcOk) Then
            Return plcErrors.Count
        End If

        '/ generate the debug file 
        '/--------------------------
        dbgOk = GenerateDbgFile(dbgFilePath)

        Return plcErrors.Count

    End Function

    ''' <summary>
    ''' Fills dbgInfoLines instead of a file. Named operands are checked against the variable
    ''' collections as an earlier load left them.
    ''' </summary>
    Function plcGenerateDebugInfo3(ByVal srcFile As String) As Integer
        Dim srcOk As Boolean
        Dim dbgOk As Boolean
        Dim er As PLCCompilerError

        plcErrors.Clear()
        If Not plcInstrs.Available Then
            er = plcErrors.Create(0, ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET)
            Return plcErrors.Count
        End If

        '/ load source codes
        '/------------------
        srcOk = LoadPLCLines(srcFile)
        If Not (srcOk) Then
            Return plcErrors.Count
        End If

        '/ generate the debug file 
        '/--------------------------
        dbgOk = GenerateDbgFile2()

        Return plcErrors.Count

    End Function

    ''' <summary>
    ''' Fields are numbered from 0. ParseString("1A.3", 0, ".") gives "1A" and item 1 gives "3". An
    ''' empty source, a negative item, or a field past the last delimiter gives "".
    ''' </summary>
    Function ParseString(ByVal Source As String, ByVal Item As Long, Optional ByVal Delimiter As Char = "|"c) As String
        ' Returns the 'ItemNo'th field from 'Source'.
        Dim B As Long
        Dim c As Long
        Dim p As Long

        c = 0
        If Len(Source) <> 0 Then
            ' With item 0 and no delimiter in the source, the result is "", not the whole string.
            If Item = 0 Then
                ' The String must returned will be between the beginning of
                ' the 'Source' string and the first separator found
                B = InStr(Source, Delimiter)
                If B > 0 Then
                    Return Left(Source, B - 1)
                End If
            Else
                ' Locate the 'c'th separator
                For B = 1 To Item
                    ' Each pass moves c to the next delimiter, so after the loop c is the position
                    ' of the Item-th delimiter.
                    c = InStr(c + 1, Source, Delimiter)
                    If c = 0 Then
                        Return ""
                    End If
                Next

                ' The String must returned will be between the 'c'th and the
                ' 'c'+1 separator
                If c > 0 Then
                    p = InStr(c + 1, Source, Delimiter)
                    If p = 0 Then
                        ' With no delimiter after the field, the field runs to the end of the
                        ' string.
                        p = Len(Source) + 1
                    End If
                    Return Mid(Source, c + 1, p - c - 1)
                End If
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Values above 255 are clamped to "FF", and single digits get a leading zero, e.g. 10 gives
    ''' "0A".
    ''' </summary>
    Function Hex2digit(ByVal value As Long) As String
        Dim str As String
        If value > 255 Then
            value = 255
        End If
        str = Hex(value)
        If Len(str) > 2 Then
            Return (Right(str, 2))
        ElseIf Len(str) = 1 Then
            Return ("0" & str)
        Else
            Return (str)
        End If
    End Function
    ''' <summary>
    ''' Values above 65535 are clamped to "FFFF".
    ''' </summary>
    Function Hex4digit(ByVal value As Long) As String
        Dim v As Long
        Dim str As String
        If value > 65535 Then
            value = 65535
        End If
        ' The high and low bytes are each formatted as two digits, e.g. 794 gives 3 and 26, which
        ' produce "031A".
        v = value \ MAX_MVARs
        str = Hex2digit(v)
        v = value Mod MAX_MVARs
        str = str & Hex2digit(v)
        Return (str)
    End Function

End Module
