Namespace JALBERIO.FX.Compilers

    ''' <summary>
    ''' Storage flag (bit 0) of an NV record's attribute byte, below the length: an NV that no
    ''' object output drives (GRLD) or one fed by an object output (GROV), as ExportGenerator
    ''' writes it with storage 0 or 1.
    ''' </summary>
    Public Enum eAttribs As Byte
        GRLD = 0
        GROV = 1
    End Enum

End Namespace
