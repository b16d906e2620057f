''' <summary>
''' One instruction of the PLC set. Code goes to the top 5 bits of the 16-bit word (Code << 11) and
''' Type tells mMain how the operand fills the low 11 bits.
''' </summary>
Public Class PlcInstruction

    Public Enum ePLC_INSTR_TYPEs
        ''' <summary>No operand.</summary>
        ePLC_OUT_L_INSTR
        ''' <summary>Logic variable or literal "index.bit".</summary>
        ePLC_LOGIC_INSTR
        ''' <summary>Label or literal line, absolute (9 bits).</summary>
        ePLC_OUT_M_INSTR
        ''' <summary>Label or literal offset, relative to this line.</summary>
        ePLC_INPUT_INSTR
        ''' <summary>Memory variable or literal (11 bits).</summary>
        ePLC_CALL_INSTR
        ePLC_GOTO_INSTR
    End Enum

    Private msName As String
    Private miCode As Integer
    Private meType As ePLC_INSTR_TYPEs

    Friend Sub New(ByVal sName As String, ByVal iCode As Integer, ByVal eType As ePLC_INSTR_TYPEs)
        msName = sName
        miCode = iCode
        meType = eType
    End Sub

    ReadOnly Property Name() As String
        Get
            Name = msName
        End Get
    End Property

    ReadOnly Property Code() As Integer
        Get
            Code = miCode
        End Get
    End Property

    ReadOnly Property [Type]() As ePLC_INSTR_TYPEs
        Get
            [Type] = meType
        End Get
    End Property

End Class
