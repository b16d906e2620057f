Imports System.Collections

''' <summary>
''' The instruction set, keyed by mnemonic. The mnemonics are those the program generators write
''' (PLCConstant in JALBERIO.FX.Objects); codes follow that order.
''' </summary>
Public Class PlcInstructions
    Inherits DictionaryBase

    ''' <summary>
    ''' The whole set is filled here for each instance, with codes 0 to 14. These fit the 5-bit
    ''' field, since its largest value is 31. The word is Code &lt;&lt; 11, so LOAD (2) gives
    ''' 0x1000.
    ''' </summary>
    Public Sub New()
        Add("NOP", 0, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_L_INSTR)
        Add("NOT", 1, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_L_INSTR)
        Add("LOAD", 2, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR)
        Add("LOAD_NOT", 3, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR)
        Add("OR_NOT", 4, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR)
        Add("AND_NOT", 5, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR)
        Add("GETC", 6, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_CALL_INSTR)
        Add("GETD", 7, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_CALL_INSTR)
        Add("PUTD", 8, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_CALL_INSTR)
        Add("END", 9, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_M_INSTR)
        Add("AND", 10, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR)
        Add("ANDB", 11, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_L_INSTR)
        Add("OR", 12, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_LOGIC_INSTR)
        Add("ORB", 13, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_OUT_L_INSTR)
        ' JMPT is the only entry of ePLC_INPUT_INSTR, so it is the only instruction whose operand
        ' is a label or offset taken relative to its own line.
        Add("JMPT", 14, PlcInstruction.ePLC_INSTR_TYPEs.ePLC_INPUT_INSTR)
    End Sub

    Private Sub Add(ByVal sName As String, ByVal iCode As Integer, ByVal eType As PlcInstruction.ePLC_INSTR_TYPEs)
        ' Dictionary.Add throws ArgumentException for a mnemonic already present, so each name
        ' above must be unique.
        Dictionary.Add(sName, New PlcInstruction(sName, iCode, eType))
    End Sub

    ''' <summary>
    ''' Nothing for a mnemonic the set does not hold.
    ''' </summary>
    Public ReadOnly Property Item(ByVal sName As String) As PlcInstruction
        Get
            ' The key lookup is case-sensitive, so callers must pass the mnemonic in upper case as
            ' written above.
            Return CType(Dictionary(sName), PlcInstruction)
        End Get
    End Property

    Public ReadOnly Property Available() As Boolean
        Get
            ' Count is the number of mnemonics held, and the constructor adds fifteen.
            Return Count > 0
        End Get
    End Property

End Class
