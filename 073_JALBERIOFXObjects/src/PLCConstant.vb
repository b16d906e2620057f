' Holds PLC instruction mnemonics as strings, plus newline and tab characters, for code in this
' assembly that writes PLC instruction text; the module is Friend, so nothing outside the assembly
' sees these names.
Namespace JALBERIO.FX.Objects
    Friend Module PLCConstant

        Public Const PLC_INSTR_NOP As String = "NOP"
        Public Const PLC_INSTR_NOT As String = "NOT"
        Public Const PLC_INSTR_LOAD As String = "LOAD"
        Public Const PLC_INSTR_LOAD_NOT As String = "LOAD_NOT"
        Public Const PLC_INSTR_OR_NOT As String = "OR_NOT"
        Public Const PLC_INSTR_AND_NOT As String = "AND_NOT"
        Public Const PLC_INSTR_GETC As String = "GETC"
        Public Const PLC_INSTR_GETD As String = "GETD"
        Public Const PLC_INSTR_PUTD As String = "PUTD"
        Public Const PLC_INSTR_END As String = "END"
        Public Const PLC_INSTR_AND As String = "AND"
        Public Const PLC_INSTR_ANDB As String = "ANDB"
        Public Const PLC_INSTR_OR As String = "OR"
        Public Const PLC_INSTR_ORB As String = "ORB"
        Public Const PLC_INSTR_JUMP_TRUE As String = "JMPT"

        ''' <summary>
        ''' ControlChars.NewLine is the two-character carriage return and line feed pair.
        ''' </summary>
        Public Const NEW_LINE As String = ControlChars.NewLine
        Public Const TAB As Char = ControlChars.Tab


    End Module
End Namespace
