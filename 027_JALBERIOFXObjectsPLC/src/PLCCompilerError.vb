''' <summary>
''' One compiler error: the source or variable line (from 0), the code and what the line held.
''' </summary>
Public Class PLCCompilerError
    Friend Line As Integer = 0
    Friend Code As ePLC_ERRORs = ePLC_ERRORs.eERR_NONE
    ''' <summary>
    ''' The offending text, such as the name AddLogicVariable or AddMemoryVariable rejected.
    ''' </summary>
    Friend Advanced As String = ""

    ReadOnly Property ErrorLine() As Integer
        Get
            ErrorLine = Line
        End Get
    End Property

    ReadOnly Property ErrorCode() As Integer
        Get
            ' The enum value is returned as its Integer value, so callers compare it against the
            ' numbers of ePLC_ERRORs.
            ErrorCode = Code
        End Get
    End Property

    ReadOnly Property ErrorAdvancedInfo() As String
        Get
            ErrorAdvancedInfo = Advanced
        End Get
    End Property

    ReadOnly Property ErrorCategory() As Integer
        Get
            ' Select Case takes the first case that matches, so a code listed in the variable case
            ' below counts as a variable error even if its value lies inside the source range.
            Select Case Code
                Case ePLC_ERRORs.eERR_NONE
                    ErrorCategory = ePLC_ERRORs_CATEGORIEs.eERR_CAT_NONE
                Case ePLC_ERRORs.eERR_VAR_NAME_FORMAT, ePLC_ERRORs.eERR_VAR_ADDR_FORMAT, _
                     ePLC_ERRORs.eERR_LOGIC_VAR_ADDING, ePLC_ERRORs.eERR_MEMORY_VAR_ADDING
                    ErrorCategory = ePLC_ERRORs_CATEGORIEs.eERR_CAT_VAR
                ' This range compares the numeric values of the enum, so every code whose value
                ' lies between eERR_SRC_LABEL_FORMAT and eERR_SRC_INVALID_MVAR_REF is a source
                ' error; a new source code must take a value inside that span to be categorised
                ' here.
                Case ePLC_ERRORs.eERR_SRC_LABEL_FORMAT To ePLC_ERRORs.eERR_SRC_INVALID_MVAR_REF
                    ErrorCategory = ePLC_ERRORs_CATEGORIEs.eERR_CAT_SRC
                Case Else
                    ' Codes caught by neither case above end up here; eERR_FILE and
                    ' eERR_PLC_INSTRUCTIONS_SET do so only if their values lie outside the source
                    ' range.
                    ErrorCategory = ePLC_ERRORs_CATEGORIEs.eERR_CAT_GENERAL
            End Select
        End Get
    End Property

    ReadOnly Property ErrorDescription() As String
        Get
            ' Each code has a fixed English text; Case Else gives "Compiler error" to any code
            ' without its own text, so adding a code without a case still yields a description.
            Select Case Code
                Case ePLC_ERRORs.eERR_NONE : Return "No error"
                Case ePLC_ERRORs.eERR_VAR_NAME_FORMAT : Return "Wrong variable name"
                Case ePLC_ERRORs.eERR_VAR_ADDR_FORMAT : Return "Wrong variable address"
                Case ePLC_ERRORs.eERR_SRC_LABEL_FORMAT : Return "Wrong label"
                Case ePLC_ERRORs.eERR_SRC_MULTIPLE_LABEL : Return "Label defined more than once"
                Case ePLC_ERRORs.eERR_SRC_INSTR_FORMAT : Return "Wrong instruction"
                Case ePLC_ERRORs.eERR_SRC_INVALID_INSTR : Return "Unknown instruction"
                Case ePLC_ERRORs.eERR_SRC_TOO_MANY_LINES : Return "Too many program lines"
                Case ePLC_ERRORs.eERR_SRC_OPERATOR_FORMAT : Return "Wrong operand"
                Case ePLC_ERRORs.eERR_SRC_INVALID_LVAR_REF : Return "Unknown logic variable"
                Case ePLC_ERRORs.eERR_SRC_INVALID_LBL_REF : Return "Unknown label"
                Case ePLC_ERRORs.eERR_SRC_INVALID_MVAR_REF : Return "Unknown memory variable"
                Case ePLC_ERRORs.eERR_FILE : Return "File error"
                Case ePLC_ERRORs.eERR_PLC_INSTRUCTIONS_SET : Return "PLC instruction set not available"
                Case ePLC_ERRORs.eERR_LOGIC_VAR_ADDING : Return "Logic variable not added"
                Case ePLC_ERRORs.eERR_MEMORY_VAR_ADDING : Return "Memory variable not added"
                Case Else : Return "Compiler error"
            End Select
        End Get
    End Property

End Class
